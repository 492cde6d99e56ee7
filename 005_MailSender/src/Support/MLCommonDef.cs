/*
 * Holds the display-name constant; the class keeps no other state.
 */
using log4net;


namespace MailSender.Support
{
    class MLCommonDef
    {
       
        public const string PROGRAM_NAME = "Mail Sender";


        public MLCommonDef()
        {
        }


    }
}
