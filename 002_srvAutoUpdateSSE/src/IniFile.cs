/*
 * Reads and writes single string values in an INI file at a fixed path through the Win32
 * profile-string functions. Each call reopens the file, so the path is the only state kept.
 */
using System.Runtime.InteropServices;
using System.Text;

namespace srvAutoUpdateSSE
{
    public  class IniFile
    {
        public string path;

        [DllImport("kernel32")]
        private static extern long WritePrivateProfileString(string section, string key, 
            string val, string filePath);
        [DllImport("kernel32")]
        private static extern int GetPrivateProfileString(string section, string key, string def, 
            StringBuilder retVal, int size, string filePath);

        public IniFile(string INIPath)
        {
            path = INIPath;
        }

        public void SetValue(string Section, string Key, string Value)
        {
            WritePrivateProfileString(Section, Key, Value, this.path);
        }

        public string GetValue(string Section, string Key)
        {
            StringBuilder Value = new StringBuilder(255);
            // Values are truncated to fit the 255-character buffer, and a missing section or key
            // gives the empty default.
            GetPrivateProfileString(Section, Key, "", Value, 255, this.path);
            return Value.ToString();
        }
    }
}
