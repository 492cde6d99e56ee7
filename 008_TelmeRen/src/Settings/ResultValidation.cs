/*
 * Carries a save outcome: a success flag and an optional message for the user.
 */
using System;

namespace TelmeRen.Settings
{
    public class ResultValidation
    {
        public bool Status { get; set; }
        public String Info { get; set; }
    }
}
