namespace BralaVel
{
    /// <summary>
    /// Specifica quale scheda dovrà essere aperta all'avvio del software
    /// </summary>
    public enum eStartTab
    {
        /// <summary>
        /// Zero, so an eStartTab field left unassigned means no tab was chosen.
        /// </summary>
        NotDefined      = 0,
        Sms             = 1,
        Email           = 2,
        Appuntamenti    = 3,        
        Configurazioni  = 4
    }
}
