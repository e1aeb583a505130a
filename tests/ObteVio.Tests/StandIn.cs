using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using Xunit;

// The tests share the program's static settings.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace ObteVio.Tests
{
    /// <summary>
    /// Starts the HTTPJolie stand-in of stubs/ on a free port of 127.0.0.1, with its own data and
    /// its one local profile as the current one.
    /// </summary>
    public sealed class StandIn : IDisposable
    {
        public readonly int Port = FreePort();
        private readonly Process m_Process;

        public StandIn()
        {
            string dll = Path.Combine(AppContext.BaseDirectory, "HttpJolie.dll");
            var info = new ProcessStartInfo("dotnet") { RedirectStandardOutput = true, UseShellExecute = false };
            foreach (string arg in new[] { dll, "--port", Port.ToString(), "--current", "012345678905" })
                info.ArgumentList.Add(arg);
            m_Process = Process.Start(info);
            // It prints one line once it listens.
            m_Process.StandardOutput.ReadLine();
        }

        /// <summary>
        /// Points the program's settings at the stand-in.
        /// </summary>
        public void Use()
        {
            clsSettings.IpAddress = "127.0.0.1";
            clsSettings.PortNum = Port;
        }

        public static int FreePort()
        {
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            int port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();
            return port;
        }

        public void Dispose()
        {
            m_Process.Kill();
            m_Process.Dispose();
        }
    }
}
