using System;
using System.IO;
using System.Runtime.InteropServices;
using System.Xml.Linq;

namespace srvAutoUpdateSSE.Tests
{
    // The test's bin folder stands as the service's program folder: srvAutoUpdateSSE.exe,
    // applicationHost.config, libkernel32.so, 7z.exe and Protocolo/files/config.ini lie there.
    static class Folder
    {
        public static readonly string Bin = AppDomain.CurrentDomain.BaseDirectory.TrimEnd('/');

        [DllImport("__Internal")]
        private static extern int mono_runtime_set_main_args(int argc, string[] argv);

        // As if the process had been started from srvAutoUpdateSSE.exe: Mono's
        // Application.ExecutablePath is the process's first argument.
        static Folder() { mono_runtime_set_main_args(1, new[] { Path.Combine(Bin, "srvAutoUpdateSSE.exe") }); }

        // DataBaseTD's folder as OnStart makes it of "localhost:tabdef-tests\TABDEF.FDB": relative,
        // so that 7z puts it under the working folder, the bin folder.
        public const string TabDef = "TABDEF-TESTS\\";

        public static void ResetIis() { File.Copy(Path.Combine(Bin, "applicationHost.start.config"), Path.Combine(Bin, "applicationHost.config"), true); }

        public static XDocument Iis() { return XDocument.Load(Path.Combine(Bin, "applicationHost.config")); }
    }
}
