/*
 * Remoting endpoint: as a MarshalByRefObject it is reached through a proxy, and each call hands
 * its message to the process-wide clsRemCache.
 */
using System;
using System.Security;

namespace RalsaVia.Utilities.WinRemoting
{
    public class clsRemRemotableObject : MarshalByRefObject
    {
        public clsRemRemotableObject()
        {
            try
            {
                
            }
            catch (Exception)
            {
               
            }
        }

        public void SetMessage(String message)
        {
            try
            {
                clsRemCache.GetInstance().MessageString = message;
            }
            catch (Exception)
            {
                //Do Nothing
            }
        }


        [SecuritySafeCritical]
        public void SetMessageCls(ref clsRemMsg message)
        {
            try
            {
                clsRemCache.GetInstance().MessageCls = message;
            }
            catch (Exception)
            {
                //Do Nothing
            }
        }
    }
}
