// Stand-in for the instant-messaging client's COM API (a sign-in service that can't be had here).
// It starts signed out and AutoSignin signs in at once. The contacts are read from contacts.txt beside
// this dll, a line each: sign-in name;friendly name;status (a MISTATUS name less its MISTATUS_ prefix).
// Editing that file raises OnContactStatusChange, off the UI thread, for each contact whose status changed.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows;

namespace MessengerAPI
{
    public class MessengerClass
    {
        private static readonly string ContactsFile = Path.Combine(Path.GetDirectoryName(typeof(MessengerClass).Assembly.Location), "contacts.txt");
        private readonly FileSystemWatcher watcher;
        private Contacts contacts = ReadContacts();

        /// <summary>
        /// Raised with a result code (0) and the new status when the user's own status changes.
        /// </summary>
        public event Action<int, MISTATUS> OnMyStatusChange;
        /// <summary>
        /// Raised with the contact, whose Status is the new one, and its previous status.
        /// </summary>
        public event Action<object, MISTATUS> OnContactStatusChange;

        public MessengerClass()
        {
            MyStatus = MISTATUS.MISTATUS_OFFLINE;
            watcher = new FileSystemWatcher(Path.GetDirectoryName(ContactsFile), Path.GetFileName(ContactsFile));
            watcher.Changed += ContactsChanged;
            watcher.EnableRaisingEvents = true;
        }

        public MISTATUS MyStatus { get; private set; }

        public object MyContacts
        {
            get { return contacts; }
        }

        public void AutoSignin()
        {
            MyStatus = MISTATUS.MISTATUS_ONLINE;
            if (OnMyStatusChange != null)
                OnMyStatusChange(0, MyStatus);
        }

        public object InstantMessage(object contact)
        {
            return new ConversationWnd((IMessengerContact)contact);
        }

        private void ContactsChanged(object sender, FileSystemEventArgs e)
        {
            // One save can raise Changed more than once, on several threads at a time.
            lock (watcher)
            {
                Contacts previous = contacts;
                try
                {
                    contacts = ReadContacts();
                }
                catch (IOException)
                {
                    // The file is still being written; its next Changed event reads it again.
                    return;
                }
                foreach (Contact contact in contacts)
                {
                    Contact old = previous.Find(c => c.SigninName == contact.SigninName);
                    if (old != null && old.Status != contact.Status && OnContactStatusChange != null)
                        OnContactStatusChange(contact, old.Status);
                }
            }
        }

        private static Contacts ReadContacts()
        {
            Contacts read = new Contacts();
            foreach (string line in File.ReadAllLines(ContactsFile).Where(l => l.Trim().Length > 0))
            {
                string[] parts = line.Split(';');
                read.Add(new Contact
                {
                    SigninName = parts[0].Trim(),
                    FriendlyName = parts[1].Trim(),
                    Status = (MISTATUS)Enum.Parse(typeof(MISTATUS), "MISTATUS_" + parts[2].Trim(), true)
                });
            }
            return read;
        }

        private class Contacts : List<Contact>, IMessengerContacts
        {
        }

        private class Contact : IMessengerContact
        {
            public string SigninName { get; set; }
            public string FriendlyName { get; set; }
            public MISTATUS Status { get; set; }
        }

        private class ConversationWnd : IMessengerConversationWnd
        {
            private readonly IMessengerContact contact;

            public ConversationWnd(IMessengerContact contact)
            {
                this.contact = contact;
            }

            public void Show()
            {
                new Window { Title = contact.FriendlyName, Width = 320, Height = 240 }.Show();
            }
        }
    }
}
