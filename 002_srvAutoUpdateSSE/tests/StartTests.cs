/*
 * Checks what OnStart takes from config.ini: the two database folders and the pool suffix from
 * SITEIIS. It also checks that OnStart starts a 100-second timer that OnStop disables, and that an
 * empty SITEIIS makes the start throw.
 */
using System;
using System.Timers;
using Xunit;

namespace srvAutoUpdateSSE.Tests
{
    public class StartTests
    {
        [Fact]
        public void OnStartReadsConfigAndStartsTheTimerOnStopStopsIt()
        {
            using (var svc = new Svc())
            {
                Assert.Equal("C:\\SSE\\BD\\", svc["_DirBase"]);
                Assert.Equal(Folder.TabDef, svc["_DirTabDef"]);
                Assert.Equal("", svc["_complPOOL"]);
                var timer = (Timer)svc["_timer"];
                Assert.Equal(100000, timer.Interval);
                Assert.True(timer.Enabled);
                svc.Call("OnStop");
                Assert.False(timer.Enabled);
            }
        }

        [Fact]
        public void SiteIisGivesThePoolSuffixAndEmptyThrows()
        {
            using (var svc = new Svc("Sydavia_SSE_Escola2"))
                Assert.Equal("Escola2", svc["_complPOOL"]);
            // Svc.Call unwraps reflection's exception, so ThrowsAny sees the ArgumentException
            // itself.
            Assert.ThrowsAny<ArgumentException>(() => new Svc(""));
        }
    }
}
