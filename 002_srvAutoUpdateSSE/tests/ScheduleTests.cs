/*
 * Tests the timer's choice of whether to run an update. Each test writes an [AutoAtualiza] section
 * with Executa, the weekday flags, the slots in Horas and the last run's date and slot. It then
 * makes one or two Tick calls and reads back what was recorded. Horas is built from HoraAtual at
 * test time, so the current slot is always listed. The listed version file is absent, so nothing
 * is installed.
 */
using System;
using System.Globalization;
using System.IO;
using Xunit;

namespace srvAutoUpdateSSE.Tests
{
    // The download servers hold a version list that asks for nothing: an update that runs ends
    // at once, recording its day and slot.
    public class ScheduleTests : IDisposable
    {
        private readonly Downloads web = new Downloads("www.google.com", "www.vendor.example");
        /// <summary>
        /// The date uses the dd/MM/yyyy form in which DataAtualizou is recorded. TodayKey picks
        /// today's key by DayOfWeek, which counts from Sunday = 0.
        /// </summary>
        private static readonly string Today = DateTime.Now.ToString("dd/MM/yyyy", new CultureInfo("pt-BR"));
        private static readonly string TodayKey = new[] { "Domingo", "Segunda", "Terca", "Quarta", "Quinta", "Sexta", "Sabado" }[(int)DateTime.Now.DayOfWeek];

        public ScheduleTests() { web.Put(Repo.Sseweb + "versao_sseweb.zip", Repo.VersionList("sse_ausente.dll", "0.0.0.0")); }

        private static string Days(string today)
        {
            // Every day is on except today's key, which takes the given value. On a Wednesday with
            // "N" this gives Quarta=N.
            return "Segunda=S;Terca=S;Quarta=S;Quinta=S;Sexta=S;Sabado=S;Domingo=S".Replace(TodayKey + "=S", TodayKey + "=" + today);
        }

        // The slot of the current time, and that slot and the next, checked.
        private static int Now() { using (var svc = new Svc()) return (int)svc.Call("HoraAtual"); }

        /// <summary>
        /// Gives now followed by '|' and, when now is below 46, now + 1 followed by '|'. For
        /// example, 12 gives "12|13|" and 46 gives "46|".
        /// </summary>
        private static string Slots(int now) { return now + "|" + (now < 46 ? (now + 1) + "|" : ""); }

        [Fact]
        public void OnAnotherDayTheFirstDueSlotRunsWhicheverSlotRanTheDayBefore()
        {
            int now = Now();
            // The last run is dated 2000 at slot now + 1, a slot later than now. On the same day
            // that would mean nothing is due, so slot now runs only because the date is old.
            using (var svc = new Svc(autoAtualiza: "Executa=S;" + Days("S") + ";Horas=" + Slots(now) + ";DataAtualizou=01/01/2000;HoraAtualizou=" + (now + 1) + ";ErroAtualiza="))
            {
                svc.Tick();
                Assert.Equal(now.ToString(), Svc.Ini("HoraAtualizou"));
                Assert.Equal(Today, Svc.Ini("DataAtualizou"));
            }
        }

        [Theory]
        [InlineData("Executa=N;")]
        [InlineData("Executa=S;")]
        public void NothingRunsWhenNotEnabledOrTodayIsOff(string executa)
        {
            // With Executa=N every day is on, so only the flag can stop the run. With Executa=S
            // only today is off.
            string today = executa == "Executa=N;" ? "S" : "N";
            using (var svc = new Svc(autoAtualiza: executa + Days(today) + ";Horas=0|;DataAtualizou=01/01/2000;HoraAtualizou=;ErroAtualiza="))
            {
                svc.Tick();
                Assert.Equal("", Svc.Ini("ErroAtualiza"));
                Assert.Equal("01/01/2000", Svc.Ini("DataAtualizou"));
            }
        }

        [Fact]
        public void OnTheSameDayADueSlotRunsOnceAndALaterOneWaits()
        {
            int now = Now();
            // HoraAtualizou = now - 1 on today's date makes slot now due, while now + 1 lies in
            // the future.
            using (var svc = new Svc(autoAtualiza: "Executa=S;" + Days("S") + ";Horas=" + Slots(now) + ";DataAtualizou=" + Today + ";HoraAtualizou=" + (now - 1) + ";ErroAtualiza="))
            {
                svc.Tick();
                Assert.Equal(now.ToString(), Svc.Ini("HoraAtualizou"));
                // Another run would now end with all download servers down.
                Directory.Delete(Path.Combine(web.Root, "www.vendor.example"));
                // ErroAtualiza staying empty and HoraAtualizou staying unchanged show that this
                // second tick ran nothing.
                svc.Tick();
                Assert.Equal("", Svc.Ini("ErroAtualiza"));
                Assert.Equal(now.ToString(), Svc.Ini("HoraAtualizou"));
            }
        }

        public void Dispose()
        {
            web.Dispose();
            // The service downloads and unpacks the version list into the bin folder; both files
            // are removed here.
            File.Delete(Path.Combine(Folder.Bin, "versao_sseweb.zip"));
            File.Delete(Path.Combine(Folder.Bin, "versao_sseweb.xml"));
        }
    }
}
