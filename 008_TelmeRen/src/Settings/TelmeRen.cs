/*
 * Gives the XML settings file name, relative, so it resolves against the current directory.
 */
using System;

namespace TelmeRen.Settings
{
    public static class TelmeRen
    {
        public static String FileName
        {
            get
            {
                return "TelmeRen.config";
            }
        }
    }
}
