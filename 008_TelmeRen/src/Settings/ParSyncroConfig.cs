/*
 * Gives the INI settings file name, a relative path resolved against the current directory.
 */
using System;

namespace TelmeRen.Settings
{
    public static class ParSyncroConfig
    {
        public static String ParPath
        {
            get
            {
                return "ParSyncro.cnf";
            }
    }
    }
}
