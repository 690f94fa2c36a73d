/*
 * Checks how the service stops a process named sse_protocolo_srv. A direct Detefon call must end
 * it and set _Matou. Two timer ticks must leave it running, and afterwards _Matou must stay true
 * only when HoraAtual gives 9 or 10.
 */
using System.Diagnostics;
using System.IO;
using Xunit;

namespace srvAutoUpdateSSE.Tests
{
    public class DailyStopTests
    {
        // A process with the name that Detefon looks for.
        private static Process StartNamed()
        {
            // A copy of /bin/sleep under a fresh temp folder gives a process named after the copy.
            // The argument 600 keeps it alive well past the test.
            string exe = Path.Combine(Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName, "sse_protocolo_srv");
            File.Copy("/bin/sleep", exe);
            return Process.Start(new ProcessStartInfo(exe, "600") { UseShellExecute = false });
        }

        [Fact]
        public void DetefonEndsTheProcess()
        {
            using (Process named = StartNamed())
            using (var svc = new Svc())
            {
                svc.Call("Detefon");
                Assert.True(named.WaitForExit(5000));
                Assert.True((bool)svc["_Matou"]);
            }
        }

        [Fact]
        public void TicksStopItOncePerWindowBetweenFiveAndSix()
        {
            using (Process named = StartNamed())
            using (var svc = new Svc())
            {
                int now = (int)svc.Call("HoraAtual");
                // The process is marked as already stopped, so a tick inside the window must not
                // end it again. Outside the window the ticks are expected to clear the mark.
                svc["_Matou"] = true;
                svc.Tick();
                svc.Tick();
                Assert.False(named.HasExited);
                Assert.Equal(now == 9 || now == 10, (bool)svc["_Matou"]);
                // Without this the sleeping copy would outlive the test.
                named.Kill();
            }
        }
    }
}
