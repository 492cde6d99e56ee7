namespace MailSender.Status
{
    /// <summary>
    /// Codici di errore (the values 010_BralaVel gives the same codes, then its next free numbers).
    /// </summary>
    public enum eStato
    {
        SUCCESS                                     = 0,
        INVALID_PARAMETER                           = 2,
        EX_SEND_EMAIL                               = 63,
        INVALID_AZIENDA_CORRENTE                    = 72,
        INVALID_AZIENDA_CORRENTE_EMAIL_PARAMETERS   = 73,
        SENDING_EMAIL_NOT_ALLOWED                   = 74
    }
}
