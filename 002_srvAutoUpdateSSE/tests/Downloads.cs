using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;

namespace srvAutoUpdateSSE.Tests
{
    // The download servers' stand-in (stubs/download-servers/server.py) on a folder of the test's
    // own, one subfolder a host, reached through the process's default proxy as http_proxy would.
    class Downloads : IDisposable
    {
        public readonly string Root = Path.Combine(Path.GetTempPath(), "sse-downloads-" + Guid.NewGuid().ToString("N"));
        private readonly Process server;

        public Downloads(params string[] hosts)
        {
            foreach (string host in hosts) Directory.CreateDirectory(Path.Combine(Root, host));
            // Port 0 lets the OS choose a free port; it is read and the listener released so the
            // server can bind it.
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            int port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();
            server = Process.Start(new ProcessStartInfo("python3", "\"" + Path.Combine(Folder.Bin, "server.py") + "\" \"" + Root + "\" " + port) { UseShellExecute = false });
            // Waits at most 100 × 100 ms = 10 s for the server to accept a connection. If it never
            // does, the constructor still returns and later requests fail.
            for (int i = 0; i < 100 && !Answers(port); i++) Thread.Sleep(100);
            WebRequest.DefaultWebProxy = new WebProxy("http://127.0.0.1:" + port);
        }

        private static bool Answers(int port)
        {
            try { using (new TcpClient("127.0.0.1", port)) return true; }
            catch (SocketException) { return false; }
        }

        // Puts a file at http://host/path.
        public string Put(string url, byte[] bytes)
        {
            var uri = new Uri(url);
            string path = Path.Combine(Root, uri.Host + uri.AbsolutePath);
            Directory.CreateDirectory(Path.GetDirectoryName(path));
            File.WriteAllBytes(path, bytes);
            return path;
        }

        public void Dispose()
        {
            server.Kill();
            server.WaitForExit();
            Directory.Delete(Root, true);
        }
    }
}
