/*
 * Shows one contact as a WPF row: a 16×16 image beside vertically centred text, laid out left to
 * right in a horizontal StackPanel. The constructor only stores the contact, so the Icon and
 * Caption properties must be set afterwards to show anything.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using MessengerAPI;

namespace Buddies
{
    /// <summary>
    /// One contact in the list: its status icon and its name, 25 high.
    /// </summary>
    public class Item : UserControl
    {
        /// <summary>
        /// Public and writable; nothing in Item reads it again after the constructor stores it.
        /// </summary>
        public IMessengerContact contact;
        private Image icon = new Image { Width = 16, Height = 16, Margin = new Thickness(4, 0, 4, 0) };
        private TextBlock caption = new TextBlock { VerticalAlignment = VerticalAlignment.Center };

        public Item(IMessengerContact contact)
        {
            this.contact = contact;
            Height = 25;
            StackPanel panel = new StackPanel { Orientation = Orientation.Horizontal };
            panel.Children.Add(icon);
            panel.Children.Add(caption);
            Content = panel;
        }

        public ImageSource Icon
        {
            // Stays null, leaving the 16-wide slot blank, until a source is assigned.
            get { return icon.Source; }
            set { icon.Source = value; }
        }

        public string Caption
        {
            get { return caption.Text; }
            set { caption.Text = value; }
        }
    }
}
