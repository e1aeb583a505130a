using System;
using System.Net;
using System.Net.Sockets;
using ObteVio;
using Xunit;

namespace ObteVio.Tests
{
    public class JolieTests
    {
        [Fact]
        public void PingWithNothingListeningGivesZeroAndTheReason()
        {
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            clsSettings.IpAddress = "127.0.0.1";
            clsSettings.PortNum = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();
            // As at start: the first call makes the connection.
            modCommon.g_Jolie = new clsJolie();

            Version ver = modCommon.g_Jolie.Ping();

            Assert.Equal(new Version(0, 0), ver);
            Assert.False(string.IsNullOrEmpty(modCommon.g_ConnectionError));
        }
    }
}
