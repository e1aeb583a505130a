using System;
using System.IO;
using System.Net;
using System.Threading.Tasks;
using ObteVio;
using Xunit;

namespace ObteVio.Tests
{
    public class UpdateTests
    {
        [Fact]
        public void CheckUpdateGivesTheListedVersionOnlyWhenItIsNewer()
        {
            // The program's fixed address reaches the version list of stubs/ through a proxy
            // that serves it for any host.
            int port = StandIn.FreePort();
            var listener = new HttpListener();
            listener.Prefixes.Add(string.Format("http://*:{0}/", port));
            listener.Start();
            byte[] list = File.ReadAllBytes(Path.Combine(AppContext.BaseDirectory, "Versions.txt"));
            Task.Run(() =>
            {
                while (listener.IsListening)
                {
                    var context = listener.GetContext();
                    context.Response.OutputStream.Write(list, 0, list.Length);
                    context.Response.Close();
                }
            });
            WebRequest.DefaultWebProxy = new WebProxy(string.Format("http://127.0.0.1:{0}", port));
            try
            {
                Assert.Equal("1.1.0", clsUpdate.CheckUpdate("ObteVio", "1.0.0"));
                Assert.Equal("", clsUpdate.CheckUpdate("ObteVio", "1.1.0"));
            }
            finally
            {
                listener.Close();
            }
        }
    }
}
