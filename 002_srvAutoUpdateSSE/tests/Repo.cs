/*
 * Builds at test time what the download servers serve: zip archives made by the 7z command, DLLs
 * that carry a chosen file version, and versao_sseweb.zip with the version list. Tests hand these
 * bytes to Downloads.Put. Version reads back the file version of what the service left on disk.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Reflection.Emit;
using System.Text;

namespace srvAutoUpdateSSE.Tests
{
    // What the vendor's servers hold, made at test time: zips (made by 7z), DLLs with a file
    // version, and the version list.
    static class Repo
    {
        public const string Sseweb = "http://ftp.vendor.example/web/secretaria/sseweb/";
        public const string Sse2 = "http://ftp.vendor.example/web/secretaria/sse2/";

        // A zip of the given files: name (with its folders), then content (bytes or text); an
        // .exe given as text is a script, made runnable.
        public static byte[] Zip(params object[] entries)
        {
            // Each call fills its own GUID-named temp folder. The archive goes one level up as
            // out.zip, so that 7z's "." does not take in the archive itself.
            string dir = Path.Combine(Path.GetTempPath(), "sse-zip-" + Guid.NewGuid().ToString("N"));
            // Entries come in pairs: even indexes are relative paths, odd indexes are contents. An
            // odd count throws on the last, unpaired name.
            for (int i = 0; i < entries.Length; i += 2)
            {
                string path = Path.Combine(dir, (string)entries[i]);
                Directory.CreateDirectory(Path.GetDirectoryName(path));
                object content = entries[i + 1];
                // A byte[] is written as it is; anything else must be a string and is written as
                // UTF-8.
                File.WriteAllBytes(path, content as byte[] ?? Encoding.UTF8.GetBytes((string)content));
                if (path.EndsWith(".exe") && content is string) Process.Start("chmod", "+x \"" + path + "\"").WaitForExit();
            }
            // 7z's exit code is not checked. If no archive was made, the read below throws.
            Process.Start(new ProcessStartInfo("7z", "a -tzip ../out.zip .") { WorkingDirectory = dir, UseShellExecute = false, RedirectStandardOutput = true }).WaitForExit();
            byte[] zip = File.ReadAllBytes(dir + "/../out.zip");
            Directory.Delete(dir, true);
            File.Delete(dir + "/../out.zip");
            return zip;
        }

        public static byte[] Dll(string version)
        {
            var name = new AssemblyName("dll" + Guid.NewGuid().ToString("N"));
            string dir = Path.GetTempPath();
            // Save access with the temp folder as directory writes the module there under a GUID
            // name, so calls don't clash on file names.
            var assembly = AppDomain.CurrentDomain.DefineDynamicAssembly(name, AssemblyBuilderAccess.Save, dir);
            assembly.SetCustomAttribute(new CustomAttributeBuilder(typeof(AssemblyFileVersionAttribute).GetConstructor(new[] { typeof(string) }), new object[] { version }));
            assembly.DefineDynamicModule(name.Name, name.Name + ".dll");
            // Turns the assembly attributes, AssemblyFileVersion among them, into a Win32 version
            // resource, which FileVersionInfo reads in Version. Without it the DLL has no file
            // version.
            assembly.DefineVersionInfoResource();
            assembly.Save(name.Name + ".dll");
            string path = Path.Combine(dir, name.Name + ".dll");
            byte[] dll = File.ReadAllBytes(path);
            File.Delete(path);
            return dll;
        }

        public static string Version(string path) { return FileVersionInfo.GetVersionInfo(path).FileVersion; }

        // versao_sseweb.zip holding versao_sseweb.xml, with a row a file: ARQUIVO, VERSAOSTR.
        public static byte[] VersionList(params string[] rows)
        {
            var xml = new StringBuilder("<?xml version=\"1.0\" standalone=\"yes\"?><DATAPACKET Version=\"2.0\"><ROWDATA>");
            // Rows pair a file name with its version. VersionList("a.dll", "1.0") gives one ROW
            // with ARQUIVO="a.dll", DESCRICAO="a.dll (descrição)" and VERSAOSTR="1.0". Values are
            // not escaped, so they must hold no quotes or angle brackets.
            for (int i = 0; i < rows.Length; i += 2)
                xml.Append("<ROW RowState=\"4\" ARQUIVO=\"" + rows[i] + "\" DESCRICAO=\"" + rows[i] + " (descrição)\" VERSAOSTR=\"" + rows[i + 1] + "\"/>");
            return Zip("versao_sseweb.xml", xml.Append("</ROWDATA></DATAPACKET>").ToString());
        }
    }
}
