/*
 * Keeps files under the service folder and their IIS pools up to date, running as a Windows
 * service. Every 100 s it checks config.ini for the allowed weekdays and half-hour slots; in a due
 * slot it downloads a version list, compares each listed file's published version with the local
 * one and installs the files that differ. OnStart reads folders and the pool-name suffix from the
 * INI and fills the slot list before it starts the timer. Atualizar downloads packages and stops
 * their pools in one pass, then extracts, replaces and restarts them in a second pass. The INI's
 * AutoAtualiza section holds errors and the last run's date and slot, which steer later ticks.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.NetworkInformation;
using System.ServiceProcess;
using System.Timers;
using System.Windows.Forms;
using System.Xml;
using Microsoft.Web.Administration;
using System.Configuration.Install;
using System.Data.SqlClient;
using Application = System.Windows.Forms.Application;

namespace srvAutoUpdateSSE
{
    /// <summary>
    /// Holds all state on one instance. The timer thread calls VerificaAtualizacao and Atualizar on
    /// the same fields that OnStart filled, so those fields must be set before the timer starts.
    /// </summary>
    public class Service1 : ServiceBase
    {
        /// <summary>
        /// Table that CarregaXML is filling. Each ARQUIVO attribute replaces it, and the previous
        /// table is added to dados first.
        /// </summary>
        public System.Data.DataTable tabela;
        public myIIS_Server myIIS;
        private IniFile ini;
        private System.ComponentModel.IContainer components;
        /// <summary>
        /// Holds one table per file from the version XML, named by its ARQUIVO value, with
        /// CAMPO/CONTEUDO rows that LerXML reads. CarregaXML resets it on each run.
        /// </summary>
        public DataSet dados = new DataSet("VERSAOXML");
        /// <summary>
        /// Folder of config.ini: Protocolo\files under the executable's folder.
        /// </summary>
        private String _FilesPath = System.IO.Path.GetDirectoryName(Application.ExecutablePath) + "\\Protocolo\\files";
        private String _ConfigINI = "config.ini";
        /// <summary>
        /// Fixes the weekday names that VerificaAtualizacao searches for and the dd/MM/yyyy text
        /// stored as DataAtualizou, so neither follows the machine's culture.
        /// </summary>
        private System.Globalization.CultureInfo _Idioma = new System.Globalization.CultureInfo("pt-BR");
        private String _ArquivoVersao = "versao_sseweb.zip";
        private String _ArquivoXML = "versao_sseweb.xml";
        private String _SiteIIS = "Sydavia_SSE";
        private String _DirBase = "";
        private String _DirTabDef = "";
        /// <summary>
        /// Suffix added to every pool, ISAPI and application name. It stays empty while the site
        /// name is the default; otherwise OnStart fills it from the site name.
        /// </summary>
        private String _complPOOL = "";
        private System.Timers.Timer _timer;
        /// <summary>
        /// Primary and mirror base URLs for the version list and the program packages. The trailing
        /// slash matters: package names are appended by plain concatenation, and Path.Combine keeps
        /// a URL that ends in '/' without adding a backslash.
        /// </summary>
        private String strHTTP1 = "http://ftp.vendor.example/web/secretaria/sseweb/";
        private String strHTTP2 = "http://www.vendor-mirror.example/secretaria/sseweb/";
        /// <summary>
        /// Primary and mirror base URLs for the two tabdef packages. Atualizar switches this pair
        /// and the pair above to the mirror together.
        /// </summary>
        private String strTABDEF1 = "http://ftp.vendor.example/web/secretaria/sse2/";
        private String strTABDEF2 = "http://www.vendor-mirror.example/secretaria/sse2/";
        /// <summary>
        /// Never shown on screen. It serves only as an indexed set of 47 half-hour slots whose
        /// checked state comes from the Horas setting. The index is what HoraAtual returns and what
        /// HoraAtualizou stores.
        /// </summary>
        private System.Windows.Forms.CheckedListBox _ListaHoras;
        /// <summary>
        /// Becomes true once the process kill has run without error in the current 05:00–05:59
        /// window. Any tick outside that window resets it, so the kill runs again the next day.
        /// </summary>
        private bool _Matou;

        public Service1()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Order matters here. ini, the folder fields and the hour list must exist before the timer
        /// starts, because the first Elapsed event, 100 s later on a pool thread, reads all of
        /// them.
        /// </summary>
        protected override void OnStart(string[] args)
        {
            myIIS = new myIIS_Server();
            ini = new IniFile(_FilesPath + "\\" + this._ConfigINI);
            String strDataBase = ini.GetValue("Conexao", "DataBase");
            // Keeps the text after the first colon, so 'host:D:\BASE\SECRETARIA.FDB' becomes
            // 'D:\BASE\SECRETARIA.FDB'. Upper-casing first lets the Replace calls match the file
            // names in any case, which leaves 'D:\BASE\'. With no colon, IndexOf gives -1 and the
            // whole value is kept.
            int iDoisPontos = strDataBase.IndexOf(":");
            _DirBase = strDataBase.Substring(iDoisPontos + 1, strDataBase.Length - (iDoisPontos + 1)).ToUpper();
            _DirBase = _DirBase.Replace("SECRETARIA.FDB", "").Replace("SIADADOS.FDB", "");
            String strDataBaseTD = ini.GetValue("Conexao", "DataBaseTD");
            // Same parse for the tabdef database. The resulting folder is where Atualizar extracts
            // tabdefweb.zip.
            int iDoisPontosTD = strDataBaseTD.IndexOf(":");
            _DirTabDef = strDataBaseTD.Substring(iDoisPontosTD + 1, strDataBaseTD.Length - (iDoisPontosTD + 1)).ToUpper();
            _DirTabDef = _DirTabDef.Replace("TABDEF.FDB", "");
            _SiteIIS = ini.GetValue("Conexao", "SITEIIS");
            // For a non-default site the suffix is everything from index 12 on; for example, a
            // 14-character site name yields its last two characters.
            if (_SiteIIS != "Sydavia_SSE")
            {
                _complPOOL = _SiteIIS.Substring(12, (_SiteIIS.Length) - 12);
            }
            CarregaLista();
            // 100000 ms is 100 s between checks. With AutoReset the timer keeps firing until
            // Atualizar stops it for the length of an update.
            int interval = 100000;
            _timer = new System.Timers.Timer(interval);
            _timer.AutoReset = true;
            _timer.Elapsed += new ElapsedEventHandler(this.VerificaAtualizacao);
            _timer.Start(); 
        }

        /// <summary>
        /// Releases what OnStart built. A later OnStart creates new instances, so the hour list
        /// comes back with no slot checked until the next tick rereads Horas.
        /// </summary>
        protected override void OnStop()
        {
            myIIS.Dispose();
            myIIS = null;
            ini = null;
            this._ListaHoras.Dispose();
            this._ListaHoras = null;
            _timer.Stop();
            _timer = null;
        }

        /// <summary>
        /// Builds 47 slots. Index 0 is 00:00, and from 01:00 on each hour has two slots, so h:00
        /// maps to index 2h-1 and h:30 to 2h (14:30 is 28, 23:30 is 46). HoraAtual must follow the
        /// same layout.
        /// </summary>
        private void CarregaLista()
        {
            _ListaHoras = new System.Windows.Forms.CheckedListBox();
            _ListaHoras.Items.Clear();
            _ListaHoras.Items.Add("00:00");
            _ListaHoras.Items.Add("01:00");
            _ListaHoras.Items.Add("01:30");
            _ListaHoras.Items.Add("02:00");
            _ListaHoras.Items.Add("02:30");
            _ListaHoras.Items.Add("03:00");
            _ListaHoras.Items.Add("03:30");
            _ListaHoras.Items.Add("04:00");
            _ListaHoras.Items.Add("04:30");
            _ListaHoras.Items.Add("05:00");
            _ListaHoras.Items.Add("05:30");
            _ListaHoras.Items.Add("06:00");
            _ListaHoras.Items.Add("06:30");
            _ListaHoras.Items.Add("07:00");
            _ListaHoras.Items.Add("07:30");
            _ListaHoras.Items.Add("08:00");
            _ListaHoras.Items.Add("08:30");
            _ListaHoras.Items.Add("09:00");
            _ListaHoras.Items.Add("09:30");
            _ListaHoras.Items.Add("10:00");
            _ListaHoras.Items.Add("10:30");
            _ListaHoras.Items.Add("11:00");
            _ListaHoras.Items.Add("11:30");
            _ListaHoras.Items.Add("12:00");
            _ListaHoras.Items.Add("12:30");
            _ListaHoras.Items.Add("13:00");
            _ListaHoras.Items.Add("13:30");
            _ListaHoras.Items.Add("14:00");
            _ListaHoras.Items.Add("14:30");
            _ListaHoras.Items.Add("15:00");
            _ListaHoras.Items.Add("15:30");
            _ListaHoras.Items.Add("16:00");
            _ListaHoras.Items.Add("16:30");
            _ListaHoras.Items.Add("17:00");
            _ListaHoras.Items.Add("17:30");
            _ListaHoras.Items.Add("18:00");
            _ListaHoras.Items.Add("18:30");
            _ListaHoras.Items.Add("19:00");
            _ListaHoras.Items.Add("19:30");
            _ListaHoras.Items.Add("20:00");
            _ListaHoras.Items.Add("20:30");
            _ListaHoras.Items.Add("21:00");
            _ListaHoras.Items.Add("21:30");
            _ListaHoras.Items.Add("22:00");
            _ListaHoras.Items.Add("22:30");
            _ListaHoras.Items.Add("23:00");
            _ListaHoras.Items.Add("23:30");
        }

        /// <summary>
        /// Maps the clock to a _ListaHoras index. The whole 00:00–00:59 hour gives 0; minutes
        /// before 30 give 2h-1 and minutes from 30 on give 2h. For example, 14:45 gives 28 and
        /// 01:10 gives 1. Hours 0 to 23 are all covered before the final return.
        /// </summary>
        private int HoraAtual()
        {
            DateTime dt = System.DateTime.Now;
            if (dt.Hour == 00) { return 0; }
            if (dt.Hour == 01 & dt.Minute < 30) { return 1; }
            if (dt.Hour == 01 & dt.Minute >= 30) { return 2; }
            if (dt.Hour == 02 & dt.Minute < 30) { return 3; }
            if (dt.Hour == 02 & dt.Minute >= 30) { return 4; }
            if (dt.Hour == 03 & dt.Minute < 30) { return 5; }
            if (dt.Hour == 03 & dt.Minute >= 30) { return 6; }
            if (dt.Hour == 04 & dt.Minute < 30) { return 7; }
            if (dt.Hour == 04 & dt.Minute >= 30) { return 8; }
            if (dt.Hour == 05 & dt.Minute < 30) { return 9; }
            if (dt.Hour == 05 & dt.Minute >= 30) { return 10; }
            if (dt.Hour == 06 & dt.Minute < 30) { return 11; }
            if (dt.Hour == 06 & dt.Minute >= 30) { return 12; }
            if (dt.Hour == 07 & dt.Minute < 30) { return 13; }
            if (dt.Hour == 07 & dt.Minute >= 30) { return 14; }
            if (dt.Hour == 08 & dt.Minute < 30) { return 15; }
            if (dt.Hour == 08 & dt.Minute >= 30) { return 16; }
            if (dt.Hour == 09 & dt.Minute < 30) { return 17; }
            if (dt.Hour == 09 & dt.Minute >= 30) { return 18; }
            if (dt.Hour == 10 & dt.Minute < 30) { return 19; }
            if (dt.Hour == 10 & dt.Minute >= 30) { return 20; }
            if (dt.Hour == 11 & dt.Minute < 30) { return 21; }
            if (dt.Hour == 11 & dt.Minute >= 30) { return 22; }
            if (dt.Hour == 12 & dt.Minute < 30) { return 23; }
            if (dt.Hour == 12 & dt.Minute >= 30) { return 24; }
            if (dt.Hour == 13 & dt.Minute < 30) { return 25; }
            if (dt.Hour == 13 & dt.Minute >= 30) { return 26; }
            if (dt.Hour == 14 & dt.Minute < 30) { return 27; }
            if (dt.Hour == 14 & dt.Minute >= 30) { return 28; }
            if (dt.Hour == 15 & dt.Minute < 30) { return 29; }
            if (dt.Hour == 15 & dt.Minute >= 30) { return 30; }
            if (dt.Hour == 16 & dt.Minute < 30) { return 31; }
            if (dt.Hour == 16 & dt.Minute >= 30) { return 32; }
            if (dt.Hour == 17 & dt.Minute < 30) { return 33; }
            if (dt.Hour == 17 & dt.Minute >= 30) { return 34; }
            if (dt.Hour == 18 & dt.Minute < 30) { return 35; }
            if (dt.Hour == 18 & dt.Minute >= 30) { return 36; }
            if (dt.Hour == 19 & dt.Minute < 30) { return 37; }
            if (dt.Hour == 19 & dt.Minute >= 30) { return 38; }
            if (dt.Hour == 20 & dt.Minute < 30) { return 39; }
            if (dt.Hour == 20 & dt.Minute >= 30) { return 40; }
            if (dt.Hour == 21 & dt.Minute < 30) { return 41; }
            if (dt.Hour == 21 & dt.Minute >= 30) { return 42; }
            if (dt.Hour == 22 & dt.Minute < 30) { return 43; }
            if (dt.Hour == 22 & dt.Minute >= 30) { return 44; }
            if (dt.Hour == 23 & dt.Minute < 30) { return 45; }
            if (dt.Hour == 23 & dt.Minute >= 30) { return 46; }
            return 0;
        }

        /// <summary>
        /// Returns true on the first probe that answers. In order, it pings a public host, pings
        /// the primary download host, pings the mirror host, then tries an HTTP GET to each of the
        /// same three. Link is only tested for emptiness: an empty value adds the public-host
        /// probes, and any other value skips them. Its text is never used, so the calls with
        /// strHTTP1 and strHTTP2 run the same probes.
        /// </summary>
        public bool CheckForInternetConnection(String Link)
        {
            bool local = false;

            Ping theNetwork = new Ping();
            if (Link == "")
            {
                try
                {
                    // Ping.Send throws, for example on a name that doesn't resolve, rather than
                    // returning a failed status. That is why each probe has its own catch to fall
                    // through to the next one.
                    if (theNetwork.Send("www.google.com").Status == IPStatus.Success)
                    {
                        local = true;
                    }
                }
                catch
                {
                    local = false;
                }
            }
            if (local == false)
            {
                try
                {
                    if (theNetwork.Send("www.vendor.example").Status == IPStatus.Success)
                    {
                        local = true;
                    }
                }
                catch
                {
                    local = false;
                }
            }
            if (local == false)
            {
                try
                {
                    if (theNetwork.Send("www.vendor-mirror.example").Status == IPStatus.Success)
                    {
                        local = true;
                    }
                }
                catch
                {
                    local = false;
                }
            }
            // The HTTP probes let a host that doesn't answer ping still count. OpenRead succeeds
            // only if a response stream opens, and the using blocks close it at once.
            if (local == false & Link == "")
            {
                Link = "http://www.google.com";
                try
                {
                    using (System.Net.WebClient cliente = new System.Net.WebClient())
                    using (Stream resposta = cliente.OpenRead(Link)) { local = resposta != null; }
                }
                catch
                {
                    local = false;
                }
            }
            if (local == false)
            {
                Link = "http://www.vendor.example";
                try
                {
                    using (System.Net.WebClient cliente = new System.Net.WebClient())
                    using (Stream resposta = cliente.OpenRead(Link)) { local = resposta != null; }
                }
                catch
                {
                    local = false;
                }
            }
            if (local == false)
            {
                Link = "http://www.vendor-mirror.example";
                try
                {
                    using (System.Net.WebClient cliente = new System.Net.WebClient())
                    using (Stream resposta = cliente.OpenRead(Link)) { local = resposta != null; }
                }
                catch
                {
                    local = false;
                }
            }
            theNetwork.Dispose();
            return local;
        }

        /// <summary>
        /// Starts the program and blocks until it exits, so Atualizar continues only after an
        /// installer finishes. A missing file is skipped silently. The exit code is not read, so
        /// only a failure to start is recorded in ErroAtualiza.
        /// </summary>
        private void ExecFile(String Arquivo, String Args)
        {
            if (File.Exists(Arquivo))
            {
                try
                {
                    ProcessStartInfo startInfo = new ProcessStartInfo();
                    startInfo.WindowStyle = ProcessWindowStyle.Normal;
                    startInfo.FileName = Arquivo;
                    startInfo.Arguments = Args;
                    Process cmd = Process.Start(startInfo);
                    cmd.WaitForExit();
                    cmd.Dispose();
                }
                catch
                {
                    ini.SetValue("AutoAtualiza", "ErroAtualiza", "Erro: Executando " + Arquivo);
                }
            }

        }

        /// <summary>
        /// Runs 7z.exe from the service folder and waits for it. 'x' recreates the archive's
        /// folders under the destination, 'e' puts every file directly in it, and -y answers yes to
        /// every prompt, so existing files are overwritten without stopping. Only a failure to
        /// start 7z is logged, since its exit code is not read.
        /// </summary>
        private void UnZip(String Arquivo, String Diretorio, bool FullPath)
        {
            String ArquivoExe = Path.Combine(Application.StartupPath, "7z.exe");
            try
            {
                ProcessStartInfo startInfo = new ProcessStartInfo();
                startInfo.WindowStyle = ProcessWindowStyle.Hidden;
                startInfo.FileName = ArquivoExe;
                // Trailing backslashes are trimmed because a backslash just before the closing
                // quote would escape that quote when the argument line is parsed;
                // Path.Combine(Local, "Protocolo\") passes such a path. A null directory gives an
                // empty -o value.
                String Destino = (Diretorio ?? "").TrimEnd('\\');
                if (FullPath)
                {
                    startInfo.Arguments = "x \"" + Arquivo + "\" -o\"" + Destino + "\" -y";
                }
                else
                {
                    startInfo.Arguments = "e \"" + Arquivo + "\" -o\"" + Destino + "\" -y";
                }
                Process cmd = Process.Start(startInfo);
                cmd.WaitForExit();
                cmd.Dispose();
            }
            catch
            {
                ini.SetValue("AutoAtualiza", "ErroAtualiza", "Erro: Descompactando " + Arquivo);
            }
        }

        private void CarregaXML(String ArquivoXML)
        {
            XmlTextReader reader = new XmlTextReader(ArquivoXML);
            // With no resolver, DTDs and external entities named in the downloaded file are not
            // fetched.
            reader.XmlResolver = null;
            bool _rowdata = false;
            bool _primeira = false;
            // Reset drops the tables from the previous run, so a file missing from the new list is
            // not updated again.
            dados.Reset();
            try
            {
                while (reader.Read())
                {
                    if (!_rowdata)
                        _rowdata = reader.Name == "ROWDATA";
                    if (_rowdata && reader.NodeType == XmlNodeType.Element && reader.HasAttributes)
                    {
                        while (reader.MoveToNextAttribute())
                            if (reader.Name != "RowState")
                            {
                                if (reader.Name == "ARQUIVO")
                                {
                                    // A table is added only when the next ARQUIVO arrives, and the
                                    // last one is added after the loop, so tables enter dados in
                                    // file order. Two entries with the same ARQUIVO value make
                                    // Tables.Add throw DuplicateNameException, which ends
                                    // Atualizar in its catch.
                                    if (_primeira)
                                        dados.Tables.Add(tabela);
                                    tabela = new System.Data.DataTable(reader.Value);
                                    tabela.Columns.Add("CAMPO", typeof(string));
                                    tabela.Columns.Add("CONTEUDO", typeof(string));
                                    if (!_primeira)
                                        _primeira = true;
                                }
                                else
                                {
                                    tabela.Rows.Add(reader.Name, reader.Value);
                                }
                            }
                    }
                }
            }
            finally
            {
                reader.Close();
            }
            dados.Tables.Add(tabela);
        }

        /// <summary>
        /// Selects the rows of table ArqDLL whose CAMPO equals the given name and returns column 1,
        /// CONTEUDO, of the first. For a missing table the indexer returns null; a missing field
        /// leaves an empty array. Either case throws, and when called from Atualizar that ends the
        /// update in its catch.
        /// </summary>
        public string LerXML(String ArqDLL, String CAMPO)
        {
            return dados.Tables[ArqDLL].Select("CAMPO = '" + CAMPO + "'")[0][1].ToString();
        }

        private String VersaoLocal(String Arquivo)
        {
            if (File.Exists(Arquivo))
            {
                try
                {
                    return FileVersionInfo.GetVersionInfo(Arquivo).FileVersion;
                }
                catch
                {
                    return "0.0.0.0";
                }
            }
            else
            {
                return "0.0.0.0";
            }
        }

        /// <summary>
        /// Takes a runtime's version from its file name rather than a version resource: the name
        /// without extension, minus its first 8 characters. So 'abcdefgh1.2.3.exe' gives '1.2.3'.
        /// </summary>
        private String VersaoRuntime(String Arquivo)
        {
            if (File.Exists(Arquivo))
            {
                String strVersao = System.IO.Path.GetFileNameWithoutExtension(Arquivo);
                return strVersao.Substring(8, strVersao.Length - 8);
            }
            return "0.0.0.0";

        }

        /// <summary>
        /// Gives the subfolder, with a trailing backslash, where a file lives under the service
        /// folder: Protocolo\ for sse_protocolo.dll, Consulta\ for sseweb.dll and the root for
        /// everything else. VersaoLocal, ApagarArquivo and File.Copy in Atualizar all go through
        /// it, so they agree on the path.
        /// </summary>
        private String VerSubDir(String Arquivo)
        {
            String strSubDir = "";
            if (Arquivo.Contains("sse_protocolo.dll"))
            {
                strSubDir = @"Protocolo\";
            }
            if (Arquivo.Contains("sseweb.dll"))
            {
                strSubDir = @"Consulta\";
            }
            return strSubDir;
        }

        /// <summary>
        /// Kills every running process with that name. _Matou becomes true when no kill throws, and
        /// also when none is running; after an exception the next tick in the window tries again.
        /// </summary>
        private void Detefon()
        {
            try
            {
                foreach (var process in Process.GetProcessesByName("sse_protocolo_srv"))
                {
                    process.Kill();
                }
                _Matou = true;
            }
            catch
            {
                _Matou = false;
            }
        }

        /// <summary>
        /// Runs on each timer tick. When Executa is S and today's weekday flag is S, it marks the
        /// slots listed in Horas and runs Atualizar for at most one slot per tick. The kill check
        /// at the end runs on every tick, whatever Executa says.
        /// </summary>
        private void VerificaAtualizacao(object sender, ElapsedEventArgs e)
        {
            System.DateTime dt = System.DateTime.Now;
            if (ini.GetValue("AutoAtualiza", "Executa") == "S")
            {
                bool bExec = false;
                // Format 'D' gives the culture's long date, and each test looks for a lowercase
                // weekday name in it. A flag is tested only while no earlier one has matched.
                if (ini.GetValue("AutoAtualiza", "Segunda") == "S" && dt.ToString("D", _Idioma).ToLower().Contains("segunda"))
                {
                    bExec = true;
                }
                if (!bExec && ini.GetValue("AutoAtualiza", "Terca") == "S" && dt.ToString("D", _Idioma).ToLower().Contains("terça"))
                {
                    bExec = true;
                }
                if (!bExec && ini.GetValue("AutoAtualiza", "Quarta") == "S" && dt.ToString("D", _Idioma).ToLower().Contains("quarta"))
                {
                    bExec = true;
                }
                if (!bExec && ini.GetValue("AutoAtualiza", "Quinta") == "S" && dt.ToString("D", _Idioma).ToLower().Contains("quinta"))
                {
                    bExec = true;
                }
                if (!bExec && ini.GetValue("AutoAtualiza", "Sexta") == "S" && dt.ToString("D", _Idioma).ToLower().Contains("sexta"))
                {
                    bExec = true;
                }
                if (!bExec && ini.GetValue("AutoAtualiza", "Sabado") == "S" && dt.ToString("D", _Idioma).ToLower().Contains("sábado"))
                {
                    bExec = true;
                }
                if (!bExec && ini.GetValue("AutoAtualiza", "Domingo") == "S" && dt.ToString("D", _Idioma).ToLower().Contains("domingo"))
                {
                    bExec = true;
                }
                if (bExec)
                {
                    // Horas is a list of slot indexes, each ended by '|', so '3|28|' checks slots
                    // 3 and 28. A final number without '|' is not applied. A non-number makes
                    // int.Parse throw, and an index above 46 makes SetItemCheckState throw. Checks
                    // are only added here, never cleared.
                    String Horas = ini.GetValue("AutoAtualiza", "Horas");
                    String HH = "";
                    for (int x = 0; x <= Horas.Length - 1; x++)
                    {
                        if (Horas.Substring(x, 1) != "|")
                        {
                            HH = HH + Horas.Substring(x, 1);
                        }
                        else
                        {
                            _ListaHoras.SetItemCheckState(int.Parse(HH), CheckState.Checked);
                            HH = "";
                        }
                    }

                    String Data = ini.GetValue("AutoAtualiza", "DataAtualizou");
                    String Hora = ini.GetValue("AutoAtualiza", "HoraAtualizou");
                    // An empty HoraAtualizou counts as slot 0.
                    if (Hora.Trim() == "")
                    {
                        Hora = "0";
                    }
                    // On a day with no recorded run, the first checked slot already reached is
                    // used, even if it passed hours ago. For example, at 14:45 (slot 28) with
                    // slots 3 and 28 checked, Atualizar(3) runs. The date and slot are saved only
                    // on success, so a failed attempt is retried on the next tick.
                    if (Data != dt.ToString("dd/MM/yyyy", _Idioma))
                    {
                        for (int x = 0; x <= _ListaHoras.Items.Count - 1; x++)
                        {
                            if (_ListaHoras.GetItemCheckState(x) == CheckState.Checked)
                            {
                                if (HoraAtual() >= x)
                                {
                                    Atualizar(x);
                                    break;
                                }
                            }
                        }
                    }
                    else
                    {
                        // On the same day, the first checked slot after the recorded one that has
                        // already been reached runs. Continuing the example: HoraAtualizou is 3,
                        // so slot 3 is skipped, and slot 28 runs because 28 > 3 and 28 <= 28.
                        for (int x = 0; x <= _ListaHoras.Items.Count - 1; x++)
                        {
                            if (_ListaHoras.GetItemCheckState(x) == CheckState.Checked)
                            {
                                if (int.Parse(Hora) < x)
                                {
                                    if (HoraAtual() >= x)
                                    {
                                        Atualizar(x);
                                        break;
                                    }
                                }
                            }
                        }
                    }
                }
            }

            // Slots 9 and 10 cover 05:00–05:59. HoraAtual reads the clock on each call, so the two
            // calls can fall on either side of a slot boundary.
            if (HoraAtual() == 9 || HoraAtual() == 10)
            {
                if (!_Matou)
                {
                    Detefon();
                }
            }
            else
            {
                _Matou = false;
            }

        }

        /// <summary>
        /// Builds the pool name from a fixed prefix plus the file name without extension. Callers
        /// append _complPOOL, so 'abc.dll' with suffix '_2' gives the prefix followed by 'abc_2'.
        /// </summary>
        private String RetornaPoolPadrao(String ArquivoDLL)
        {
            return "pool_sydavia_" + Path.GetFileNameWithoutExtension(ArquivoDLL);
        }

        /// <summary>
        /// Returns true when some pool in the local IIS configuration has exactly this name,
        /// compared with a case-sensitive string ==. The ServerManager is disposed before
        /// returning.
        /// </summary>
        private bool VerificarPools(String ArquivoDLL, String ComplPOOL)
        {
            bool local = false;
            ServerManager oServerManager = new ServerManager();
            foreach (ApplicationPool ap in oServerManager.ApplicationPools)
            {
                local = (ap.Name == RetornaPoolPadrao(ArquivoDLL) + ComplPOOL);
                if (local)
                {
                    break;
                }
            }
            oServerManager.Dispose();
            return local;
        }

        /// <summary>
        /// Returns true once the file no longer exists. A missing file counts as deleted at once,
        /// because File.Delete doesn't throw for it. Failure throws rather than returning, so
        /// callers never see false.
        /// </summary>
        private bool ApagarArquivo(String Arquivo)
        {
            bool local = false;
            int tentativas = 0;
            while (!local)
            {
                try
                {
                    File.Delete(Arquivo);
                    local = !File.Exists(Arquivo);
                }
                catch
                {
                    // A missing folder leaves nothing to delete.
                    local = !File.Exists(Arquivo);
                }
                // A file that stays for 10 s ends the update in error.
                if (!local)
                {
                    if (++tentativas == 10) throw new IOException("Arquivo travado: " + Arquivo);
                    System.Threading.Thread.Sleep(1000);
                }
            }
            return local;
        }

        /// <summary>
        /// Starts the pool through myIIS. It returns true or throws; it never returns false.
        /// </summary>
        private bool IniciaPool(String Pool)
        {
            bool local = false;
            int tentativas = 0;
            while (!local)
            {
                try
                {
                    myIIS.StartApplicationPool(Pool);
                    local = true;
                }
                catch
                {
                    local = false;
                    // StartApplicationPool catches its own errors; only a call on myIIS, gone after OnStop, throws here: 10 tries, 1 s apart, then the update ends in error.
                    if (++tentativas == 10) throw;
                    System.Threading.Thread.Sleep(1000);
                }
            }
            return local;
        }

        /// <summary>
        /// Runs one update for slot iUltHora. It fetches the version ZIP and builds tbListaArqs,
        /// with one row per listed file and an 'x' where the published version differs from the
        /// local one. Then it makes two passes over the rows. Every download and pool stop happens
        /// before the first local file is replaced, so a failed download throws before any
        /// installed file changes.
        /// </summary>
        private void Atualizar(int iUltHora)
        {
            String strDescricao = "";
            String strDLL = "";
            String strVersao = "";
            String strVersaoWeb = "";
            String strArquivoZIP = "";
            String strArquivoRUNTIME = "";
            String strMarcaX = "";

            bool bWSPROT = false;
            bool bTABDEF = false;
            bool bSSEAUX = false;
            bool bRUNTIME = false;
            bool bSUBIRNOVODLL = false;
            bool bErro = false;
            int iQtdeArqsAtualizados = 0;
            int iQtdeArqsAtualizarInicio = 0;
            DateTime dt = System.DateTime.Now;
            String Local = Application.StartupPath;
            // Staging folder for downloaded packages and the files extracted from them; it is
            // created if absent.
            String Local_ZIP = Path.Combine(Application.StartupPath, @"ZIP");
            String LinkSite = strHTTP1;
            String LinkSiteBD = strTABDEF1;

            //Caso Não Exista Diretório Temporario
            WebClient cliente = new WebClient();
            if (!Directory.Exists(Local_ZIP)) { Directory.CreateDirectory(Local_ZIP); }
            // If no probe answers, only ErroAtualiza is set. No date is saved, so the next tick
            // tries this slot again.
            if (CheckForInternetConnection(""))
            {
                System.Data.DataTable tbListaArqs = new System.Data.DataTable();
                tbListaArqs.Columns.Add("Aplicativo", typeof(string));
                tbListaArqs.Columns.Add("Versao_Atual", typeof(string));
                tbListaArqs.Columns.Add("Versao_Web", typeof(string));
                tbListaArqs.Columns.Add("DLL", typeof(string));
                tbListaArqs.Columns.Add("X", typeof(string));
                tbListaArqs.DefaultView.Sort = "X DESC";
                bool Tentando = true;
                // Clears the last error first, so any later value in ErroAtualiza belongs to this
                // run. UnZip and ExecFile overwrite the same key.
                ini.SetValue("AutoAtualiza", "ErroAtualiza", "");
                try
                {
                    // Stops new ticks for the length of the update. The catch or the finally
                    // restarts the timer.
                    _timer.Stop();

                    LinkSite = strHTTP1;
                    // Falls back to the mirror URLs for both the program and the tabdef packages.
                    // CheckForInternetConnection runs the same probes for either argument, so the
                    // second call answers as the first did unless the network changed in between.
                    if (!CheckForInternetConnection(strHTTP1))
                    {
                        LinkSite = strHTTP2;
                        LinkSiteBD = strTABDEF2;
                        if (!CheckForInternetConnection(strHTTP2))
                        {
                            ini.SetValue("AutoAtualiza", "ErroAtualiza", "Erro: Todos os servidores de download estão fora do ar.");
                            Tentando = false;
                        }
                    }
                    if (Tentando)
                    {
                        // Downloads the version archive and extracts it flat into the service
                        // folder. If that leaves no XML there, the table stays empty and both
                        // passes do nothing, yet the finally still saves the run as done.
                        cliente.DownloadFile(Path.Combine(LinkSite, _ArquivoVersao), Path.Combine(Application.StartupPath, _ArquivoVersao));
                        UnZip(Path.Combine(Application.StartupPath, _ArquivoVersao), Application.StartupPath, false);
                        if (File.Exists(Path.Combine(Application.StartupPath, _ArquivoXML)))
                        {
                            CarregaXML(Path.Combine(Application.StartupPath, _ArquivoXML));
                            for (int y = 0; y <= dados.Tables.Count - 1; y++)
                            {
                                strDLL = dados.Tables[y].TableName;
                                strDescricao = LerXML(dados.Tables[y].TableName, "DESCRICAO");
                                strVersaoWeb = LerXML(dados.Tables[y].TableName, "VERSAOSTR");
                                // The local path is the service folder plus VerSubDir plus the
                                // name. A runtime entry instead takes its version from its file
                                // name in the root.
                                strVersao = VersaoLocal(Path.Combine(Application.StartupPath, VerSubDir(strDLL) + strDLL));
                                if (strDLL.Contains("runtime"))
                                {
                                    strVersao = VersaoRuntime(Path.Combine(Application.StartupPath, strDLL));
                                }
                                if (strVersaoWeb.Trim() != strVersao.Trim())
                                {
                                    iQtdeArqsAtualizarInicio += 1;
                                    strMarcaX = "x";
                                }
                                else
                                {
                                    strMarcaX = "";
                                }
                                tbListaArqs.Rows.Add(strDescricao, strVersao, strVersaoWeb, strDLL, strMarcaX);
                            }
                        }

                        for (int y = 0; y <= tbListaArqs.Rows.Count - 1; y++)
                        {
                            strDLL = tbListaArqs.Rows[y].Field<String>("DLL");
                            // The package name is the listed name with .dll or .exe replaced by
                            // .zip, so abc.dll becomes abc.zip.
                            strArquivoZIP = strDLL.Replace(".dll", ".zip").Replace(".exe",".zip");
                            bool bATUALIZAR = (tbListaArqs.Rows[y].Field<String>("X") == "x");
                            // These tests use Contains on the package name, so each special case
                            // catches any name that includes the word. The branch order below
                            // decides which case wins when several match.
                            bTABDEF = strArquivoZIP.Contains("tabdef");
                            bWSPROT = strArquivoZIP.Contains("wsprotocolo") & bATUALIZAR;
                            bSSEAUX = (strArquivoZIP.Contains("sse_aux_consulta") || strArquivoZIP.Contains("sseweb_aux")) & bATUALIZAR;

                            if (bATUALIZAR)
                            {
                                if (bTABDEF)
                                {
                                    // The tabdef pair comes from LinkSiteBD and every other
                                    // package from LinkSite. Special packages are only downloaded
                                    // here; they are extracted in the second pass.
                                    cliente.DownloadFile(LinkSiteBD + "tabdef.zip", Path.Combine(Local_ZIP, "tabdef.zip"));
                                    cliente.DownloadFile(LinkSiteBD + "tabdefweb.zip", Path.Combine(Local_ZIP, "tabdefweb.zip"));
                                }
                                else if (bWSPROT)
                                {
                                    cliente.DownloadFile(LinkSite + "wsprotocolo.zip", Path.Combine(Local_ZIP, "wsprotocolo.zip"));
                                    cliente.DownloadFile(LinkSite + "wsprotocoloweb.zip", Path.Combine(Local_ZIP, "wsprotocoloweb.zip"));
                                }
                                else if (bSSEAUX)
                                {
                                    if (strArquivoZIP.Contains("sse_aux_consulta"))
                                    {
                                        cliente.DownloadFile(LinkSite + "sse_aux_consulta.zip", Path.Combine(Local_ZIP, "sse_aux_consulta.zip"));
                                        cliente.DownloadFile(LinkSite + "sseauxconsultaweb.zip", Path.Combine(Local_ZIP, "sseauxconsultaweb.zip"));
                                    }
                                    if (strArquivoZIP.Contains("sseweb_aux"))
                                    {
                                        cliente.DownloadFile(LinkSite + "sseweb_aux.zip", Path.Combine(Local_ZIP, "sseweb_aux.zip"));
                                        cliente.DownloadFile(LinkSite + "ssewebauxweb.zip", Path.Combine(Local_ZIP, "ssewebauxweb.zip"));
                                    }
                                }
                                else
                                {
                                    // Ordinary packages are extracted flat into Local_ZIP right
                                    // away, leaving each file under its listed name for the second
                                    // pass. Runtime and ssereports packages have no branch here,
                                    // so they take this one too.
                                    cliente.DownloadFile(LinkSite + strArquivoZIP, Path.Combine(Local_ZIP, strArquivoZIP));
                                    UnZip(Path.Combine(Local_ZIP, strArquivoZIP), Local_ZIP, false);
                                }
                                // Stops the file's pool, if IIS has one, before the second pass
                                // touches any file.
                                if (VerificarPools(strDLL, _complPOOL))
                                {
                                    myIIS.StopApplicationPool(RetornaPoolPadrao(strDLL) + this._complPOOL);
                                }
                                iQtdeArqsAtualizados += 1;
                            }
                        }



                        // The second pass derives the same flags again from each row, adds runtime
                        // and ssereports, and installs in the same row order as the downloads.
                        for (int y = 0; y <= tbListaArqs.Rows.Count - 1; y++)
                        {
                            strDLL = tbListaArqs.Rows[y].Field<String>("DLL");
                            strArquivoZIP = strDLL.Replace(".dll", ".zip").Replace(".exe", ".zip");
                            bool bATUALIZAR = (tbListaArqs.Rows[y].Field<String>("X") == "x");
                            bTABDEF = strArquivoZIP.Contains("tabdef");
                            bWSPROT = strArquivoZIP.Contains("wsprotocolo") & bATUALIZAR;
                            bSSEAUX = (strArquivoZIP.Contains("sse_aux_consulta") || strArquivoZIP.Contains("sseweb_aux")) & bATUALIZAR;
                            bRUNTIME = strArquivoZIP.Contains("runtime") & bATUALIZAR;
                            bool bSSERELATORIOS = strArquivoZIP.Contains("ssereports") & bATUALIZAR;

                            if (bRUNTIME)
                            {
                                strArquivoRUNTIME = strDLL;
                            }

                           // A name that matches several tests takes the first matching branch.
                           // Anything unmatched is treated as a single file to replace.
                           if (bATUALIZAR)
                            {
                                if (bTABDEF)
                                {
                                    UnZip(Path.Combine(Local_ZIP, "tabdef.zip"), Local, false);
                                    // tabdef.zip goes to the service folder, and tabdefweb.zip
                                    // goes to the folder taken from DataBaseTD in OnStart.
                                    UnZip(Path.Combine(Local_ZIP, "tabdefweb.zip"), _DirTabDef, false);
                                }
                                else if (bWSPROT)
                                {
                                    UnZip(Path.Combine(Local_ZIP, "wsprotocolo.zip"), Local, false);
                                    // The web part keeps its folder layout ('x') under
                                    // wsprotocolo\.
                                    UnZip(Path.Combine(Local_ZIP, "wsprotocoloweb.zip"), Path.Combine(Local, @"wsprotocolo\"), true);
                                }
                                else if (bRUNTIME)
                                {
                                    UnZip(Path.Combine(Local_ZIP, strArquivoZIP), Local, false);
                                    // The installer runs from Local_ZIP, where the first pass
                                    // extracted it, with silent switches, and the update waits
                                    // until it exits.
                                    ExecFile(Path.Combine(Local_ZIP, strArquivoRUNTIME), "/SILENT /SUPPRESSMSGBOXES");
                                }
                                else if (bSSERELATORIOS)
                                {
                                    // The ssereports.exe extracted in the first pass is handed to
                                    // 7z as the archive and unpacked with its folders into
                                    // Protocolo\.
                                    UnZip(Path.Combine(Local_ZIP, "ssereports.exe"), Path.Combine(Local, @"Protocolo\"), true);
                                }
                                else if (bSSEAUX)
                                {
                                    if (strArquivoZIP.Contains("sse_aux_consulta"))
                                    {
                                        UnZip(Path.Combine(Local_ZIP, "sse_aux_consulta.zip"), Local, false);
                                        UnZip(Path.Combine(Local_ZIP, "sseauxconsultaweb.zip"), Path.Combine(Local, @"Consulta\"), true);
                                    }
                                    if (strArquivoZIP.Contains("sseweb_aux"))
                                    {
                                        UnZip(Path.Combine(Local_ZIP, "sseweb_aux.zip"), Local, false);
                                        UnZip(Path.Combine(Local_ZIP, "ssewebauxweb.zip"), Path.Combine(Local, @"Protocolo\"), true);
                                    }
                                }
                                else
                                {
                                    // This is decided before the delete: a file that was absent
                                    // counts as new and gets the IIS set-up calls below.
                                    bSUBIRNOVODLL = !File.Exists(Path.Combine(Local, VerSubDir(strDLL) + strDLL));
                                    // ApagarArquivo either returns true or throws, so the copy
                                    // follows whenever it returns.
                                    if (ApagarArquivo(Path.Combine(Local, VerSubDir(strDLL) + strDLL)))
                                    {
                                        // File.Copy does not overwrite here, so it relies on the
                                        // delete above having removed the target.
                                        File.Copy(Path.Combine(Local_ZIP, strDLL), Path.Combine(Local, VerSubDir(strDLL) + strDLL));
                                        if (bSUBIRNOVODLL)
                                        {
                                            // The calls on myIIS run in this order: site, pool,
                                            // pool stop, ISAPI entry, application, then
                                            // SalvaConfiguracoes last. Every name carries
                                            // _complPOOL.
                                            myIIS.checkDefaultSite(this._SiteIIS);
                                            myIIS.checkApplicationPool(RetornaPoolPadrao(strDLL) + this._complPOOL);
                                            myIIS.StopApplicationPool(RetornaPoolPadrao(strDLL) + this._complPOOL);
                                            myIIS.checkISAPIRestriction(strDLL + this._complPOOL, Path.Combine(Local, VerSubDir(strDLL) + strDLL));
                                            myIIS.checkNewApp(Path.GetFileNameWithoutExtension(strDLL)+this._complPOOL, Path.Combine(Local, VerSubDir(strDLL)));
                                            myIIS.SalvaConfiguracoes();
                                        }
                                        // Starts the pool whether the first pass stopped it or it
                                        // was just set up; IniciaPool throws after 10 failed
                                        // tries.
                                        if (VerificarPools(strDLL, this._complPOOL))
                                        {
                                            IniciaPool(RetornaPoolPadrao(strDLL) + this._complPOOL);
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
                catch
                {
                    // Any exception in the try lands here. The timer restarts and ErroAtualiza
                    // becomes Erro, replacing any more specific message. bErro keeps the finally
                    // from saving the date, so the same slot is retried on the next tick.
                    _timer.Start();
                    cliente = null;
                    ini.SetValue("AutoAtualiza", "ErroAtualiza", "Erro");
                    bErro = true;
                }
                finally
                {
                    // Saves the date and slot only on success, and only if a server answered;
                    // VerificaAtualizacao compares these values to pick the next slot. Errors
                    // logged by UnZip or ExecFile don't throw, so those runs still count as
                    // success here.
                    if (!bErro)
                    {
                        _timer.Start();
                        cliente = null;
                        if (Tentando)
                        {
                            ini.SetValue("AutoAtualiza", "DataAtualizou", dt.ToString("dd/MM/yyyy", _Idioma));
                            ini.SetValue("AutoAtualiza", "HoraAtualizou", iUltHora.ToString());
                        }
                    }
                }
            }
            else
            {
                ini.SetValue("AutoAtualiza", "ErroAtualiza", "Erro: Sem Internet");
            }
        }

        /// <summary>
        /// Disposes the designer container when it is set, then lets ServiceBase dispose its own
        /// resources.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Called from the constructor, before OnStart. It only sets ServiceName.
        /// </summary>
        private void InitializeComponent()
        {
            // 
            // Service1
            // 
            this.ServiceName = "Service1";
        }
    }
}
