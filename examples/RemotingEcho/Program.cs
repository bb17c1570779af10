using System;
using System.Collections;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Channels.Tcp;
using RalsaVia.Utilities.WinRemoting;

namespace RemotingEcho
{
    /// <summary>
    /// Host and client in one: serves clsRemRemotableObject on a loopback TCP channel, attaches an
    /// observer that prints what reaches it, and sends a text and a message through a proxy.
    /// </summary>
    static class Program
    {
        class PrintingObserver : clsRemObserver
        {
            public void Notify(string text)
            {
                Console.WriteLine("Notify: " + text);
            }

            public void NotifyCls(ref clsRemMsg message)
            {
                Console.WriteLine("NotifyCls: " + message.eMsg + " " + message.strValue + " " + message.intValue);
            }
        }

        static void Main()
        {
            TcpChannel channel = new TcpChannel(new Hashtable { { "port", 0 }, { "bindTo", "127.0.0.1" } }, null, null);
            ChannelServices.RegisterChannel(channel, false);
            RemotingConfiguration.RegisterWellKnownServiceType(typeof(clsRemRemotableObject), "RemotingEcho", WellKnownObjectMode.Singleton);
            clsRemCache.Attach(new PrintingObserver());

            string url = channel.GetUrlsForUri("RemotingEcho")[0];
            clsRemRemotableObject proxy = (clsRemRemotableObject)Activator.GetObject(typeof(clsRemRemotableObject), url);
            proxy.SetMessage("Hello over " + url);
            clsRemMsg msg = new clsRemMsg { eMsg = clsRemMsg.eMsgType.Show, strValue = "a message", intValue = 7 };
            proxy.SetMessageCls(ref msg);
        }
    }
}
