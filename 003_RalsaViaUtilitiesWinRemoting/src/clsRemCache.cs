/*
 * Forwards messages that arrive in this process to a single registered observer. Attach stores the
 * observer in a static field shared by every caller. GetInstance creates one cache object on first
 * use and returns it afterwards. Its write-only properties pass each string or clsRemMsg straight
 * to that observer's Notify or NotifyCls. Attach should therefore run before messages arrive.
 */
using System;

namespace RalsaVia.Utilities.WinRemoting
{
    public class clsRemCache
    {
        /// <summary>
        /// Static, so Attach works without an instance, and a later Attach replaces the earlier
        /// observer.
        /// </summary>
        public static clsRemObserver lRemObserver;
        private static clsRemCache lInstance;
        
        private clsRemCache()
        {
            try
            {

            }
            catch (Exception)
            {

            }
        }

        public static void Attach(clsRemObserver observer)
        {
            try
            {
                lRemObserver = observer;
            }
            catch (Exception)
            {

            }
        }

        public static clsRemCache GetInstance()
        {
            try
            {
                if (lInstance == null)
                {
                    lInstance = new clsRemCache();
                }
                return lInstance;
            }
            catch (Exception)
            {
                return null;
            }
        }

        /// <summary>
        /// Setting this delivers the string rather than storing it; with no observer attached, the
        /// call fails inside the try and the value is dropped without error.
        /// </summary>
        public String MessageString
        {
            set
            {
                try
                {
                    lRemObserver.Notify(value);
                }
                catch (Exception)
                {
                    
                }
            }
        }

        public clsRemMsg MessageCls
        {
            set
            {
                try
                {
                    // Passing by ref lets the observer alter or replace the message object.
                    lRemObserver.NotifyCls(ref value);
                }
                catch (Exception)
                {
                    
                }
            }
        }
    }
}
