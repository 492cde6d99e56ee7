/*
 * Reads and writes keys of one Windows INI file through the kernel32 profile-string functions,
 * with strings marshalled as ANSI. The path field chooses the file for every call.
 */
using System.Text;
using System.Runtime.InteropServices;

namespace BralaVel
{
    public class IniFile
    {
        public string path;

        [DllImport("kernel32", CharSet = CharSet.Ansi)]
        private static extern long
        WritePrivateProfileString(string section, string key, string val, string filePath);

        [DllImport("kernel32", CharSet = CharSet.Ansi)]
        private static extern int
        GetPrivateProfileString(string section, string key, string def, System.Text.StringBuilder retVal, int size, string filePath);

        /// <summary>
        /// INIFile Constructor.
        /// </summary>
        /// <PARAM name="INIPath"></PARAM>
        public IniFile(string INIPath)
        {
            path = INIPath;
        }

        public void IniWriteValue(string Section, string Key, string Value)
        {
            WritePrivateProfileString(Section, Key, Value, this.path);
        }

        public string IniReadValue(string Section, string Key)
        {
            System.Text.StringBuilder temp = new System.Text.StringBuilder(255);
            // A missing section or key yields the empty default. A value longer than 254
            // characters comes back cut to fit, because the 255-character buffer includes the
            // terminating null.
            int i = GetPrivateProfileString(Section, Key, "", temp, 255, this.path);
            return temp.ToString();
        }

    }
}
