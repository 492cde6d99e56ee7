using System;
using System.Diagnostics;

namespace CBUtils
{
    /// <summary>
    /// Log degli errori dei controlli: ogni eccezione va ai listener di Trace dell'applicazione.
    /// </summary>
    public static class CBLogSupp
    {
        public static void SetLogException(Exception ex)
        {
            if (ex != null)
                Trace.TraceError("{0:yyyy-MM-dd HH:mm:ss} {1}", DateTime.Now, ex);
        }
    }
}
