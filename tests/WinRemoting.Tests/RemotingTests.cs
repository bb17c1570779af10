/*
 * Checks that calls made through a TCP remoting proxy reach the observer attached to clsRemCache
 * with every field intact, and that the calls still return when no observer is attached.
 * RemotingHost sets up the channel and the service in its static constructor, and every proxy in
 * these tests shares that setup. clsRemCache is static state, so each test attaches its own
 * observer before it makes any call.
 */
using System;
using System.Collections;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Channels.Tcp;
using RalsaVia.Utilities.WinRemoting;
using Xunit;

namespace WinRemoting.Tests
{
    /// <summary>
    /// The host's side: serves the object on a loopback TCP channel, on a port chosen at run time,
    /// and hands out proxies to it as a client would get them.
    /// </summary>
    public class RemotingHost
    {
        private static readonly string Url;

        static RemotingHost()
        {
            // Port 0 lets the system choose a free port, and bindTo keeps the listener on
            // loopback.
            TcpChannel channel = new TcpChannel(new Hashtable { { "port", 0 }, { "bindTo", "127.0.0.1" } }, null, null);
            ChannelServices.RegisterChannel(channel, false);
            RemotingConfiguration.RegisterWellKnownServiceType(typeof(clsRemRemotableObject), "Messages", WellKnownObjectMode.Singleton);
            // The URL is read back from the channel, because the port is known only after binding.
            Url = channel.GetUrlsForUri("Messages")[0];
        }

        public static clsRemRemotableObject Proxy()
        {
            // Activator.GetObject returns a proxy without contacting the host; the singleton
            // object is created on the first call made through it.
            return (clsRemRemotableObject)Activator.GetObject(typeof(clsRemRemotableObject), Url);
        }
    }

    /// <summary>
    /// Keeps only the last text and the last message it received, so the test can read them after
    /// the calls return.
    /// </summary>
    public class RecordingObserver : clsRemObserver
    {
        public string Text;
        public clsRemMsg Message;

        public void Notify(string text)
        {
            Text = text;
        }

        public void NotifyCls(ref clsRemMsg message)
        {
            Message = message;
        }
    }

    public class RemotingTests
    {
        [Fact]
        public void ClientMessages_ReachTheAttachedObserver()
        {
            RecordingObserver observer = new RecordingObserver();
            clsRemCache.Attach(observer);
            clsRemRemotableObject proxy = RemotingHost.Proxy();
            // Confirms that the calls travel through remoting and not to a local object.
            Assert.True(RemotingServices.IsTransparentProxy(proxy));

            proxy.SetMessage("hello");
            clsRemMsg msg = new clsRemMsg
            {
                eMsg = clsRemMsg.eMsgType.Mute1Hour,
                strValue = "text",
                intValue = 42,
                clsProcData = new clsWebProc { strName = "proc", booIsRunning = true }
            };
            proxy.SetMessageCls(ref msg);

            // These asserts run right after the calls, so they pass only if the observer was
            // notified before SetMessage and SetMessageCls returned.
            Assert.Equal("hello", observer.Text);
            Assert.Equal(clsRemMsg.eMsgType.Mute1Hour, observer.Message.eMsg);
            Assert.Equal("text", observer.Message.strValue);
            Assert.Equal(42, observer.Message.intValue);
            // The nested clsProcData arriving with its fields set shows that the whole object
            // graph crossed the channel.
            Assert.Equal("proc", observer.Message.clsProcData.strName);
            Assert.True(observer.Message.clsProcData.booIsRunning);
        }

        [Fact]
        public void WithNoObserver_CallsReturnWithoutError()
        {
            // Sets up the no-observer case; the test passes if neither call throws.
            clsRemCache.Attach(null);
            clsRemRemotableObject proxy = RemotingHost.Proxy();
            clsRemMsg msg = new clsRemMsg();

            proxy.SetMessage("nobody listens");
            proxy.SetMessageCls(ref msg);
        }
    }
}
