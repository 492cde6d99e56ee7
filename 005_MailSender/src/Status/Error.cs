/*
 * Carries one eStato result code, which stays SUCCESS until a caller sets EStatus.
 */
namespace MailSender.Status

{
    /// <summary>
    /// Description of Error.
    /// </summary>
    public class Error
    {
        public eStato EStatus
        {
            get { return m_eStatus; }
            set { m_eStatus = value; }
        }

        private eStato m_eStatus = eStato.SUCCESS;

        public Error() {}

    }
}
