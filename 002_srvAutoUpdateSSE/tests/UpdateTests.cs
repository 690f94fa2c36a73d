using System;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using Microsoft.Web.Administration;
using Xunit;

namespace srvAutoUpdateSSE.Tests
{
    public class UpdateTests : IDisposable
    {
        private readonly Downloads web = new Downloads("www.google.com", "www.vendor.example");
        /// <summary>
        /// Field initializers run for each test instance before the constructor body, so this list
        /// holds the bin folder as it was before the test wrote anything.
        /// </summary>
        private readonly string[] before = Directory.GetFileSystemEntries(Folder.Bin, "*", SearchOption.AllDirectories);

        public UpdateTests() { Folder.ResetIis(); }

        private static string Bin(string path) { return Path.Combine(Folder.Bin, path); }

        private static XElement Pool(string name)
        {
            // SingleOrDefault gives null when the pool is absent, so a state check on a missing
            // pool fails with a NullReferenceException.
            return Folder.Iis().Descendants("applicationPools").Elements("add").SingleOrDefault(e => (string)e.Attribute("name") == name);
        }

        [Fact]
        public void ChangedDllsAreReplacedUnchangedLeftAndNewOnesRegisteredInIis()
        {
            // The pool of the existing DLL is created and committed beforehand, so it exists in
            // the saved file before the run starts.
            var iis = new ServerManager();
            iis.ApplicationPools.Add("pool_sydavia_sse_protocolo");
            iis.CommitChanges();
            File.WriteAllBytes(Bin("Protocolo/sse_protocolo.dll"), Repo.Dll("1.0.0.1"));
            File.WriteAllBytes(Bin("sse_igual.dll"), Repo.Dll("3.1.0.0"));
            // An existing Consulta folder is where the new sseweb.dll is expected to land, as the
            // checks further down show.
            Directory.CreateDirectory(Bin("Consulta"));
            web.Put(Repo.Sseweb + "versao_sseweb.zip", Repo.VersionList("sse_protocolo.dll", "1.0.0.2", "sse_igual.dll", "3.1.0.0", "sse_novo.dll", "1.0.0.0", "sseweb.dll", "1.0.0.0"));
            web.Put(Repo.Sseweb + "sse_protocolo.zip", Repo.Zip("sse_protocolo.dll", Repo.Dll("1.0.0.2")));
            web.Put(Repo.Sseweb + "sse_novo.zip", Repo.Zip("sse_novo.dll", Repo.Dll("1.0.0.0")));
            web.Put(Repo.Sseweb + "sseweb.zip", Repo.Zip("sseweb.dll", Repo.Dll("1.0.0.0")));

            // The old ErroAtualiza=velho shows that a successful run clears an earlier error.
            using (var svc = new Svc(autoAtualiza: "ErroAtualiza=velho"))
                svc.Call("Atualizar", 7);

            Assert.Equal("1.0.0.2", Repo.Version(Bin("Protocolo/sse_protocolo.dll")));
            Assert.Equal("3.1.0.0", Repo.Version(Bin("sse_igual.dll")));
            Assert.False(File.Exists(Bin("ZIP/sse_igual.zip")));
            Assert.Equal("1.0.0.0", Repo.Version(Bin("sse_novo.dll")));
            // Both states are read from the saved file: the pool of the replaced DLL and the newly
            // made pool must both be Started.
            Assert.Equal("Started", (string)Pool("pool_sydavia_sse_protocolo").Attribute("state"));
            Assert.Equal("Started", (string)Pool("pool_sydavia_sse_novo").Attribute("state"));
            XDocument saved = Folder.Iis();
            Assert.Contains(saved.Descendants("isapiCgiRestriction").Elements("add"), e => (string)e.Attribute("description") == "sse_novo.dll" && (string)e.Attribute("path") == Bin("sse_novo.dll"));
            Assert.Contains(saved.Descendants("site").Elements("application"), a => (string)a.Attribute("path") == "/sse_novo" && (string)a.Attribute("applicationPool") == "pool_sydavia_sse_novo");
            // A new DLL of a subfolder is registered where it was put.
            Assert.Equal("1.0.0.0", Repo.Version(Bin("Consulta/sseweb.dll")));
            // The expected path mixes separators. Bin joins the bin folder with '/', and the
            // service is expected to join Consulta and the file name with a backslash.
            Assert.Contains(saved.Descendants("isapiCgiRestriction").Elements("add"), e => (string)e.Attribute("description") == "sseweb.dll" && (string)e.Attribute("path") == Bin("Consulta\\sseweb.dll"));
            Assert.Contains(saved.Descendants("site").Elements("application"), a => (string)a.Attribute("path") == "/sseweb" && (string)a.Element("virtualDirectory").Attribute("physicalPath") == Bin("Consulta\\"));
            // The run records today's date in pt-BR dd/MM/yyyy form and the slot passed to
            // Atualizar, 7.
            Assert.Equal(DateTime.Now.ToString("dd/MM/yyyy", new CultureInfo("pt-BR")), Svc.Ini("DataAtualizou"));
            Assert.Equal("7", Svc.Ini("HoraAtualizou"));
            Assert.Equal("", Svc.Ini("ErroAtualiza"));
        }

        [Fact]
        public void RunAfterRunEndsAsTheCheckedConnectionsAreGivenBack()
        {
            File.WriteAllBytes(Bin("sse_igual.dll"), Repo.Dll("3.1.0.0"));
            web.Put(Repo.Sseweb + "versao_sseweb.zip", Repo.VersionList("sse_igual.dll", "3.1.0.0"));
            using (var svc = new Svc())
                for (int run = 1; run <= 3; run++)
                    Assert.True(System.Threading.Tasks.Task.Run(() => svc.Call("Atualizar", run)).Wait(30000), "run " + run);
            Assert.Equal("3", Svc.Ini("HoraAtualizou"));
        }

        [Fact]
        public void OtherKindsAreUnpackedWhereTheyBelongAndTheRuntimeInstallerRuns()
        {
            // Each listed name brings its own zips and targets, as the checks below show. tabdef
            // takes tabdef.zip and tabdefweb.zip from sse2, the second unpacked into the TabDef
            // folder. Each web part's second zip goes under bin in its own folder. The runtime
            // installer is unpacked into ZIP and run. ssereports.exe is unpacked into Protocolo.
            web.Put(Repo.Sseweb + "versao_sseweb.zip", Repo.VersionList("tabdef.dll", "5.0", "wsprotocolo.dll", "5.0", "sse_aux_consulta.dll", "5.0",
                "sseweb_aux.dll", "5.0", "runtime_2.0.1.exe", "2.0.1", "ssereports.exe", "5.0"));
            web.Put(Repo.Sse2 + "tabdef.zip", Repo.Zip("tabdef.txt", "t"));
            web.Put(Repo.Sse2 + "tabdefweb.zip", Repo.Zip("tabdefweb.txt", "t"));
            web.Put(Repo.Sseweb + "wsprotocolo.zip", Repo.Zip("wsprotocolo.txt", "w"));
            web.Put(Repo.Sseweb + "wsprotocoloweb.zip", Repo.Zip("bin/wsprotocoloweb.txt", "w"));
            web.Put(Repo.Sseweb + "sse_aux_consulta.zip", Repo.Zip("sse_aux_consulta.txt", "a"));
            web.Put(Repo.Sseweb + "sseauxconsultaweb.zip", Repo.Zip("bin/sseauxconsultaweb.txt", "a"));
            web.Put(Repo.Sseweb + "sseweb_aux.zip", Repo.Zip("sseweb_aux.txt", "a"));
            web.Put(Repo.Sseweb + "ssewebauxweb.zip", Repo.Zip("bin/ssewebauxweb.txt", "a"));
            // The runtime installer is a shell script that writes its arguments to a file named
            // after itself plus .args, showing how the service started it.
            web.Put(Repo.Sseweb + "runtime_2.0.1.zip", Repo.Zip("runtime_2.0.1.exe", "#!/bin/sh\necho \"$@\" > \"$0.args\"\n"));
            // ssereports.exe is itself a zip, so unpacking it yields relatorios/ssereports.txt.
            web.Put(Repo.Sseweb + "ssereports.zip", Repo.Zip("ssereports.exe", Repo.Zip("relatorios/ssereports.txt", "r")));

            using (var svc = new Svc())
                svc.Call("Atualizar", 3);

            Assert.Equal("", Svc.Ini("ErroAtualiza"));
            Assert.True(File.Exists(Bin("tabdef.txt")));
            Assert.True(File.Exists(Bin("TABDEF-TESTS/tabdefweb.txt")));
            Assert.True(File.Exists(Bin("wsprotocolo.txt")));
            Assert.True(File.Exists(Bin("wsprotocolo/bin/wsprotocoloweb.txt")));
            Assert.True(File.Exists(Bin("sse_aux_consulta.txt")));
            Assert.True(File.Exists(Bin("Consulta/bin/sseauxconsultaweb.txt")));
            Assert.True(File.Exists(Bin("sseweb_aux.txt")));
            Assert.True(File.Exists(Bin("Protocolo/bin/ssewebauxweb.txt")));
            Assert.True(File.Exists(Bin("runtime_2.0.1.exe")));
            // The installer ran from the ZIP folder with /SILENT /SUPPRESSMSGBOXES; echo adds the
            // trailing newline.
            Assert.Equal("/SILENT /SUPPRESSMSGBOXES\n", File.ReadAllText(Bin("ZIP/runtime_2.0.1.exe.args")));
            Assert.True(File.Exists(Bin("Protocolo/relatorios/ssereports.txt")));
        }

        [Fact]
        public void NoHostAnsweringIsSemInternet()
        {
            // With both host folders gone the failure is expected to be reported as Sem Internet,
            // not as the download-servers message.
            Directory.Delete(Path.Combine(web.Root, "www.google.com"));
            Directory.Delete(Path.Combine(web.Root, "www.vendor.example"));
            using (var svc = new Svc()) svc.Call("Atualizar", 3);
            Assert.Equal("Erro: Sem Internet", Svc.Ini("ErroAtualiza"));
        }

        [Theory]
        [InlineData(false, "Erro")]
        [InlineData(true, "Erro: Todos os servidores de download estão fora do ar.")]
        public void AFailureDuringTheUpdateIsErroAndRecordsNoRun(bool serversDown, string erro)
        {
            web.Put(Repo.Sseweb + "versao_sseweb.zip", Repo.VersionList("sse_ausente.dll", "1.0.0.0"));
            if (serversDown) Directory.Delete(Path.Combine(web.Root, "www.vendor.example"));
            using (var svc = new Svc(autoAtualiza: "DataAtualizou=01/01/2000"))
            {
                svc.Call("Atualizar", 3);
                // The timer is still enabled after a failed run, so later ticks go on.
                Assert.True(((System.Timers.Timer)svc["_timer"]).Enabled);
            }
            Assert.Equal(erro, Svc.Ini("ErroAtualiza"));
            // DataAtualizou keeps its old value, so the failed run does not count as the day's
            // run.
            Assert.Equal("01/01/2000", Svc.Ini("DataAtualizou"));
        }

        [Fact]
        public void AFileThatStaysLockedEndsTheRunInErro()
        {
            File.WriteAllBytes(Bin("sse_travado.dll"), Repo.Dll("1.0.0.1"));
            web.Put(Repo.Sseweb + "versao_sseweb.zip", Repo.VersionList("sse_travado.dll", "1.0.0.2"));
            web.Put(Repo.Sseweb + "sse_travado.zip", Repo.Zip("sse_travado.dll", Repo.Dll("1.0.0.2")));
            // Immutable: not even root can delete it.
            Process.Start("chattr", "+i \"" + Bin("sse_travado.dll") + "\"").WaitForExit();
            // chattr needs root and a filesystem that supports the flag. The finally clears it so
            // Dispose can delete the file.
            try
            {
                // The 30 s limit fails the test if the run never returns while the file cannot be
                // replaced.
                using (var svc = new Svc())
                    Assert.True(System.Threading.Tasks.Task.Run(() => svc.Call("Atualizar", 3)).Wait(30000));
            }
            finally { Process.Start("chattr", "-i \"" + Bin("sse_travado.dll") + "\"").WaitForExit(); }
            Assert.Equal("Erro", Svc.Ini("ErroAtualiza"));
        }

        [Fact]
        public void AnUnpackingFailureKeepsItsMessage()
        {
            web.Put(Repo.Sseweb + "versao_sseweb.zip", Repo.VersionList("sse_novo.dll", "1.0.0.0"));
            // Without 7z.exe the first unpack, of versao_sseweb.zip itself, fails. The finally
            // puts the program back even if the run throws.
            File.Move(Bin("7z.exe"), Bin("7z.exe.fora"));
            try
            {
                using (var svc = new Svc()) svc.Call("Atualizar", 3);
            }
            finally { File.Move(Bin("7z.exe.fora"), Bin("7z.exe")); }
            Assert.Equal("Erro: Descompactando " + Bin("versao_sseweb.zip"), Svc.Ini("ErroAtualiza"));
            // In this failure the slot is still recorded as 3.
            Assert.Equal("3", Svc.Ini("HoraAtualizou"));
        }

        public void Dispose()
        {
            web.Dispose();
            // Only paths added during the test are deleted, longest first, so that files and inner
            // folders go before the folders holding them. File.Delete does nothing for a path
            // already removed with its folder.
            foreach (string path in Directory.GetFileSystemEntries(Folder.Bin, "*", SearchOption.AllDirectories).Except(before).OrderByDescending(p => p.Length))
                if (Directory.Exists(path)) Directory.Delete(path, true); else File.Delete(path);
        }
    }
}
