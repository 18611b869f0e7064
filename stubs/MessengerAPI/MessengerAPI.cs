// Stand-in for the instant-messaging client's COM API (a sign-in service that can't be had here):
// only the types that the Buddies tile uses.
using System.Collections;

namespace MessengerAPI
{
    public enum MISTATUS
    {
        MISTATUS_UNKNOWN,
        MISTATUS_OFFLINE,
        MISTATUS_ONLINE,
        MISTATUS_BUSY,
        MISTATUS_BE_RIGHT_BACK,
        MISTATUS_IDLE,
        MISTATUS_AWAY
    }

    public interface IMessengerContact
    {
        string SigninName { get; }
        string FriendlyName { get; }
        MISTATUS Status { get; }
    }

    public interface IMessengerContacts : IEnumerable
    {
    }

    public interface IMessengerConversationWnd
    {
        void Show();
    }
}
