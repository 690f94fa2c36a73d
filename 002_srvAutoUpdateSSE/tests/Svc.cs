/*
 * Wraps a Service1 for tests. The constructor writes config.ini with fixed [Conexao] settings and
 * the given [AutoAtualiza] keys, then calls OnStart. Call and the indexer reach private methods
 * and fields by name. Ini rereads a saved key, and Dispose calls OnStop only when _timer is set.
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;

namespace srvAutoUpdateSSE.Tests
{
    // A Service1 started as the service manager would (OnStart), on a config.ini that the test
    // writes, with its private members reached by reflection.
    class Svc : IDisposable
    {
        public static readonly string ConfigIni = Path.Combine(Folder.Bin, "Protocolo", "files", "config.ini");
        public readonly Service1 Service = new Service1();

        public Svc(string siteIis = "Sydavia_SSE", string autoAtualiza = "Executa=N")
        {
            File.WriteAllText(ConfigIni, "[Conexao]\nDataBase=localhost:C:\\SSE\\BD\\SECRETARIA.FDB\nDataBaseTD=localhost:tabdef-tests\\TABDEF.FDB\nSITEIIS=" + siteIis
                + "\n\n[AutoAtualiza]\n" + autoAtualiza.Replace(";", "\n") + "\n");
            Call("OnStart", new object[] { new string[0] });
        }

        public object Call(string name, params object[] args)
        {
            try { return typeof(Service1).GetMethod(name, BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public).Invoke(Service, args); }
            catch (TargetInvocationException e) { throw e.InnerException; }
        }

        public object this[string field]
        {
            get { return Field(field).GetValue(Service); }
            set { Field(field).SetValue(Service, value); }
        }

        private static FieldInfo Field(string name) { return typeof(Service1).GetField(name, BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public); }

        public static string Ini(string key) { return new IniFile(ConfigIni).GetValue("AutoAtualiza", key); }

        // One tick of the service's timer.
        public void Tick() { Call("VerificaAtualizacao", null, null); }

        public void Dispose() { if (this["_timer"] != null) Call("OnStop"); }
    }
}
