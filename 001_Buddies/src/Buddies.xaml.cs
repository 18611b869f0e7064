/*
 * Shows the user's Messenger contacts in two lists, online and offline, built from a
 * MessengerClass instance and kept current from its status events. Load rebuilds both lists from
 * MyContacts; when the user's own status is offline, it instead empties them and shows the sign-in
 * grid. The own-status event calls Load, and Load is also public. Contact status events are passed
 * to the UI thread with Dispatcher.Invoke, where an item is first moved between lists and then
 * given the icon for its new status. Height is reported through HeightChangedEvent as 25 per
 * online item, or 50 for the sign-in view.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using MessengerAPI;

namespace Buddies
{
    /// <summary>
    /// Interaction logic for main.xaml
    /// </summary>
    public partial class Buddies : UserControl
    {
        /// <summary>
        /// The one Messenger client that every handler and Load read from; it is created with the
        /// control.
        /// </summary>
        MessengerClass msn = new MessengerClass();

        /// <summary>
        /// These delegate types wrap Load and the per-contact methods so they can be handed to
        /// Dispatcher.Invoke.
        /// </summary>
        private delegate void LoadDelegate();
        private delegate void ContactStatusChangedDelegate(IMessengerContact contact);
        private delegate void ChangeStatusIconDelegate(MISTATUS status,Item item);

        /// <summary>
        /// Carries the height this control wants: 25 per online item, or 50 while signed out.
        /// </summary>
        public event HeightChangedEventHandler HeightChangedEvent;

        public delegate void HeightChangedEventHandler(double height);

        public Buddies()
        {
            InitializeComponent();
            // Only event handlers are attached here; the lists stay empty until the own-status
            // event fires or a caller runs Load.
            msn.OnMyStatusChange += msn_OnMyStatusChange;
            msn.OnContactStatusChange += msn_OnContactStatusChange;
        }

        void msn_OnMyStatusChange(int hr, MISTATUS mMyStatus)
        {
            // Dispatcher.Invoke runs Load on the control's UI thread and waits for it, because
            // Load touches WPF elements.
            ContactList.Dispatcher.Invoke(new LoadDelegate(Load), null);
        }

        void msn_OnContactStatusChange(object pMContact, MISTATUS previousStatus)
        {
            try
            {
                // A sender that is not an IMessengerContact throws here, and the catch below shows
                // the message.
                IMessengerContact contact = (IMessengerContact)pMContact;

                // A change from anything into Offline or Unknown moves the item to the offline list.
                if ((previousStatus != MISTATUS.MISTATUS_OFFLINE && contact.Status == MISTATUS.MISTATUS_OFFLINE) || (previousStatus != MISTATUS.MISTATUS_UNKNOWN && contact.Status == MISTATUS.MISTATUS_UNKNOWN))
                {
                    OnlineList.Dispatcher.Invoke(new ContactStatusChangedDelegate(MoveToOffline), contact);
                }
                
                // A contact that was Offline or Unknown before this event and is neither now is moved
                // back to the online list.
                if ((previousStatus == MISTATUS.MISTATUS_OFFLINE || previousStatus == MISTATUS.MISTATUS_UNKNOWN) && contact.Status != MISTATUS.MISTATUS_OFFLINE && contact.Status != MISTATUS.MISTATUS_UNKNOWN)
                {
                    OfflineList.Dispatcher.Invoke(new ContactStatusChangedDelegate(MoveToOnline), contact);
                }

                // This runs after any move, because ChangeStatusIcon searches the list that
                // matches the new status.
                ContactList.Dispatcher.Invoke(new ContactStatusChangedDelegate(ChangeStatusIcon), contact);
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message);
            }
        }

        /// <summary>
        /// Items are matched by SigninName, not by object identity.
        /// </summary>
        void MoveToOnline(IMessengerContact contact)
        {
            foreach (Item item in OfflineList.Children)
            {
                if (item.contact.SigninName == contact.SigninName)
                {
                    OfflineList.Children.Remove(item);
                    OnlineList.Children.Add(item);

                    // Three online items give a height of 75.
                    if (OnlineList.Children.Count > 0)
                    {
                        SetHeight(OnlineList.Children.Count * 25);
                    }
                    // Only the first match is moved, and the loop does not go on over a collection
                    // it has just changed.
                    break;
                }
            }
        }


        void MoveToOffline(IMessengerContact contact)
        {
            foreach (Item item in OnlineList.Children)
            {
                if (item.contact.SigninName == contact.SigninName)
                {
                    OnlineList.Children.Remove(item);
                    OfflineList.Children.Add(item);

                    // Three online items minus one leaves 2, so the height becomes 50. When the
                    // last online item leaves, the count is 0 and no new height is sent.
                    if (OnlineList.Children.Count > 0)
                    {
                        SetHeight(OnlineList.Children.Count * 25);
                    }
                    break;
                }
            }
        }

        void ChangeStatusIcon(IMessengerContact contact)
        {
            UIElementCollection panel;
            // An Unknown contact has been moved to the offline list, so it is looked up there.
            if (contact.Status == MISTATUS.MISTATUS_OFFLINE || contact.Status == MISTATUS.MISTATUS_UNKNOWN)
            {
                panel = OfflineList.Children;
            }
            else
            {
                panel = OnlineList.Children;
            }

            // There is no break, so every item in the panel with the same SigninName gets the new
            // icon.
            foreach (Item item in panel)
            {
                if (item.contact.SigninName == contact.SigninName)
                {
                    // The online icon covers both MISTATUS_ONLINE and any status not listed. Idle,
                    // away and be-right-back share one icon.
                    switch (contact.Status)
                    {
                        case MISTATUS.MISTATUS_UNKNOWN:
                        case MISTATUS.MISTATUS_OFFLINE:
                            item.Icon = new BitmapImage(new Uri("/Buddies;component/Resources/offline.png", UriKind.Relative));

                            break;
                        case MISTATUS.MISTATUS_ONLINE:
                            item.Icon = new BitmapImage(new Uri("/Buddies;component/Resources/online.png", UriKind.Relative));
                            break;
                        case MISTATUS.MISTATUS_BUSY:
                            item.Icon = new BitmapImage(new Uri("/Buddies;component/Resources/busy.png", UriKind.Relative));
                            break;
                        case MISTATUS.MISTATUS_BE_RIGHT_BACK:
                        case MISTATUS.MISTATUS_IDLE:
                        case MISTATUS.MISTATUS_AWAY:
                            item.Icon = new BitmapImage(new Uri("/Buddies;component/Resources/away.png", UriKind.Relative));
                            break;
                        default:
                            item.Icon = new BitmapImage(new Uri("/Buddies;component/Resources/online.png", UriKind.Relative));
                            break;
                    }
                }
            }
        }

        public void Load()
        {
            // Signed out: both lists are emptied, so a later sign-in rebuilds them from scratch.
            if (msn.MyStatus == MISTATUS.MISTATUS_OFFLINE)
            {
                this.OnlineList.Children.Clear();
                this.OfflineList.Children.Clear();
                ContactList.Visibility = System.Windows.Visibility.Hidden;
                this.SignInGrid.Visibility = System.Windows.Visibility.Visible;

                // This fixed height of 50 is for the sign-in view.
                SetHeight(50);
            }
            else
            {
                ContactList.Visibility = System.Windows.Visibility.Visible;
                this.SignInGrid.Visibility = System.Windows.Visibility.Hidden;
                // Both lists are cleared before the rebuild, so calling Load twice does not
                // duplicate items.
                OnlineList.Children.Clear();
                OfflineList.Children.Clear();

                // MyContacts is cast to IMessengerContacts so it can be enumerated.
                foreach (IMessengerContact contact in (IMessengerContacts)msn.MyContacts)
                {
                    Item item = new Item(contact);
                    item.Foreground = Brushes.White;
                    item.Caption = contact.FriendlyName;
                    // Each item opens a conversation with its own contact when clicked.
                    item.MouseLeftButtonDown += new MouseButtonEventHandler(item_MouseLeftButtonDown);

                    switch (contact.Status)
                    {
                        case MISTATUS.MISTATUS_OFFLINE:
                            {
                                item.Icon = new BitmapImage(new Uri("/Buddies;component/Resources/offline.png", UriKind.Relative));
                                OfflineList.Children.Add(item);
                            }
                            break;
                        case MISTATUS.MISTATUS_ONLINE:
                            {
                                item.Icon = new BitmapImage(new Uri("/Buddies;component/Resources/online.png", UriKind.Relative));
                                OnlineList.Children.Add(item);
                            }
                            break;
                        case MISTATUS.MISTATUS_BUSY:
                            {
                                item.Icon = new BitmapImage(new Uri("/Buddies;component/Resources/busy.png", UriKind.Relative));
                                OnlineList.Children.Add(item);
                            }
                            break;
                        case MISTATUS.MISTATUS_BE_RIGHT_BACK:
                        case MISTATUS.MISTATUS_IDLE:
                        case MISTATUS.MISTATUS_AWAY:
                            {
                                item.Icon = new BitmapImage(new Uri("/Buddies;component/Resources/away.png", UriKind.Relative));
                                OnlineList.Children.Add(item);
                            }
                            break;
                        // MISTATUS_UNKNOWN and any other status not listed land here, so such a
                        // contact starts in the online list with the online icon.
                        default:
                            {
                                item.Icon = new BitmapImage(new Uri("/Buddies;component/Resources/online.png", UriKind.Relative));
                                OnlineList.Children.Add(item);
                            }
                            break;
                    }
                }
                // With no online contacts, no height is sent and the previous height stays.
                if (OnlineList.Children.Count > 0)
                {
                    SetHeight(25 * OnlineList.Children.Count);
                }
            }
        }

        void item_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            // InstantMessage is given the clicked item's contact, and its result is cast to a
            // conversation window that is then shown.
            IMessengerConversationWnd chat = (IMessengerConversationWnd)msn.InstantMessage(((Item)sender).contact);
            chat.Show();
        }

        private void TextBlock_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            try
            {
                // Sign-in errors are shown in a message box. Any later change of the user's own
                // status reaches Load through msn_OnMyStatusChange.
                msn.AutoSignin();
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message);
            }
        }

        void SetHeight(double height)
        {
            // HeightChangedEvent is invoked directly, so a handler has to be attached before Load
            // or a status change reaches this point.
            HeightChangedEvent(height);
        }

    }
}
