/*
 * Gives the SQLite file path and connection string for syncrgcevent.sqlite in a DB folder under
 * the current directory; the string is built once, the path on every read.
 */
using System;

namespace TelmeRen.Settings
{
    public static class DbConfig
    {
        public static String DbPath
        {
            get
            {
                return Environment.CurrentDirectory + "\\DB\\" + "syncrgcevent.sqlite";
            }
        }
        static String _connStr =
        "Data Source=" + Environment.CurrentDirectory +
        "\\DB\\" + "syncrgcevent.sqlite" +
            ";Version=3;datetimeformat=InvariantCulture;";

        public static String ConnStr
        {
            get { return _connStr; }
        }

    }
}
