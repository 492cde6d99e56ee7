using System;

namespace CBCustomCtrl
{
    /// <summary>
    /// EventHandler per la valorizzazione delle colonne non legate al primario
    /// </summary>
    public delegate void UnboundedColumnEventHandler(Object sender, UnboundedColumnEventArgs e);

}
