/*
 * Receiver contract that clsRemCache forwards messages to.
 */
namespace RalsaVia.Utilities.WinRemoting
{
    public interface clsRemObserver
    {
        void Notify(string text);
        void NotifyCls(ref clsRemMsg message);
    }
}
