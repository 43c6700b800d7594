/*
 * Exercises the remoting layer through EchoServer, a ServerBase with two public methods. The tests
 * cover calls by method name through Invoke, ServerProxy building the server type in-process from
 * a type name, and ServerProxy reaching an object published on a TCP remoting channel. The last
 * test registers a channel on a free loopback port and unregisters it in finally, since a
 * registered channel stays for the whole application domain.
 */
using System;
using System.Collections;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Channels.Tcp;
using QuabeTro.Remoting;
using Xunit;

namespace QuabeTro.Common.Tests
{
	public class EchoServer : ServerBase
	{
		public string Echo(string text) { return "echo:" + text; }
		public int Add(int a, int b) { return a + b; }
	}

	public class RemotingTests
	{
		[Fact]
		public void InvokeFindsMethodIgnoringCaseAndRefusesOthers()
		{
			IRemoteServer server = new EchoServer();
			Assert.Equal("echo:x", server.Invoke("ECHO", new object[] { "x" }));
			Assert.Throws<TargetException>(() => server.Invoke("Missing", null));
			// ToString is public on every object but is still expected to be refused by Invoke.
			Assert.Throws<TargetException>(() => server.Invoke("ToString", null));
			Assert.Throws<ArgumentNullException>(() => server.Invoke("Echo", new object[] { null }));
		}

		[Fact]
		public void ServerProxyCreatesTypeLocally()
		{
			ServerProxy proxy = new ServerProxy("QuabeTro.Common.Tests.EchoServer");
			Assert.Equal(3, proxy.Invoke("add", new object[] { 1, 2 }));
			// Here the assembly name comes before the type name, the reverse of the usual .NET
			// order.
			proxy = new ServerProxy("QuabeTro.Common.Tests, QuabeTro.Common.Tests.EchoServer");
			Assert.Equal("echo:a", proxy.Invoke("Echo", new object[] { "a" }));
			Assert.Throws<ArgumentException>(() => new ServerProxy("mscorlib, System.Object"));
		}

		[Fact]
		public void ServerProxyCallsPublishedObjectOverTcp()
		{
			// Port 0 makes the system pick a free port, and the probe is stopped at once so the
			// channel can bind that port.
			TcpListener probe = new TcpListener(IPAddress.Loopback, 0);
			probe.Start();
			int port = ((IPEndPoint)probe.LocalEndpoint).Port;
			probe.Stop();
			Hashtable props = new Hashtable();
			props["port"] = port;
			props["bindTo"] = "127.0.0.1";
			TcpChannel channel = new TcpChannel(props, null, null);
			ChannelServices.RegisterChannel(channel, false);
			try
			{
				EchoServer server = new EchoServer();
				RemotingServices.Marshal(server, "Echo.rem");
				ServerProxy proxy = new ServerProxy("tcp://127.0.0.1:" + port + "/Echo.rem");
				Assert.Equal("echo:remote", proxy.Invoke("Echo", new object[] { "remote" }));
				RemotingServices.Disconnect(server);
			}
			finally
			{
				ChannelServices.UnregisterChannel(channel);
			}
		}
	}
}
