using System;
using System.Globalization;
using Xunit;

namespace srvAutoUpdateSSE.Tests
{
    // Only the internet check's host answers: an update that runs ends at once, recording its
    // slot and "Erro: Todos os servidores de download estão fora do ar.".
    public class ScheduleTests : IDisposable
    {
        private const string Ran = "Erro: Todos os servidores de download estão fora do ar.";
        private readonly Downloads web = new Downloads("www.google.com");
        private static readonly string Today = DateTime.Now.ToString("dd/MM/yyyy", new CultureInfo("pt-BR"));
        private static readonly string TodayKey = new[] { "Domingo", "Segunda", "Terca", "Quarta", "Quinta", "Sexta", "Sabado" }[(int)DateTime.Now.DayOfWeek];

        private static string Days(string today)
        {
            return "Segunda=S;Terca=S;Quarta=S;Quinta=S;Sexta=S;Sabado=S;Domingo=S".Replace(TodayKey + "=S", TodayKey + "=" + today);
        }

        [Fact]
        public void OnAnotherDayTheFirstCheckedSlotFromTheLastOneRuns()
        {
            using (var svc = new Svc(autoAtualiza: "Executa=S;" + Days("S") + ";Horas=1|5|9|;DataAtualizou=01/01/2000;HoraAtualizou=2;ErroAtualiza="))
            {
                svc.Tick();
                Assert.Equal(Ran, Svc.Ini("ErroAtualiza"));
                Assert.Equal("5", Svc.Ini("HoraAtualizou"));
                Assert.Equal(Today, Svc.Ini("DataAtualizou"));
            }
        }

        [Theory]
        [InlineData("Executa=N;")]
        [InlineData("Executa=S;")]
        public void NothingRunsWhenNotEnabledOrTodayIsOff(string executa)
        {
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
            int now;
            using (var svc = new Svc()) now = (int)svc.Call("HoraAtual");
            string slots = now + "|" + (now < 46 ? (now + 1) + "|" : "");
            using (var svc = new Svc(autoAtualiza: "Executa=S;" + Days("S") + ";Horas=" + slots + ";DataAtualizou=" + Today + ";HoraAtualizou=" + (now - 1) + ";ErroAtualiza="))
            {
                svc.Tick();
                Assert.Equal(Ran, Svc.Ini("ErroAtualiza"));
                Assert.Equal(now.ToString(), Svc.Ini("HoraAtualizou"));
                new IniFile(Svc.ConfigIni).SetValue("AutoAtualiza", "ErroAtualiza", "");
                svc.Tick();
                Assert.Equal("", Svc.Ini("ErroAtualiza"));
            }
        }

        public void Dispose() { web.Dispose(); }
    }
}
