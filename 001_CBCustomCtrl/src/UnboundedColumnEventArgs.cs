using System;

namespace CBCustomCtrl
{
    /// <summary>
    /// Argomenti dell'evento UnboundedColumnEventHandler
    /// </summary>
    public class UnboundedColumnEventArgs : EventArgs
    {
    }
}
