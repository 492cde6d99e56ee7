/*
 * Defines the application's status and error codes as one enum in the nested namespace
 * BralaVel.Status, with SUCCESS at 0 and each failure as a distinct positive value. The logging
 * helpers elsewhere in this document use one of these values in their error text, through string
 * concatenation. Since every member has an explicit number, a code's value stays fixed wherever it
 * is shown or compared.
 */
using BralaVel.Status;

namespace BralaVel
{
    namespace Status
    {
        #region enum

        /// <summary>
        /// Codici di errore
        /// </summary>
        public enum eStato
        {
            /// <summary>
            /// SUCCESS is 0, which is also default(eStato), so a field or array element of this
            /// type that was never assigned reads as success.
            /// </summary>
            SUCCESS                             = 0,
            OBJ_REQUIRED                        = 1,
            INVALID_PARAMETER                   = 2,
            PRIMO_NOT_WORKING                   = 3,
            INVALID_CONNECTION                  = 4,
            IMPORT_FROM_COMUNICA_FAILED         = 5,
            IMPORT_AZIENDA_FROM_PRIMO_FAILED    = 6,
            IMPORT_FROM_SMS_CODA_FAILED         = 7,
            AZIENDA_NON_ABILITATA_INVIO         = 8,
            INVALID_SMTP_CONFIG                 = 9,
            EMPTY_ROWS                          = 10,
            INVALID_COUNT                       = 11,
            INVALID_DB                          = 12,
            INVALID_AZIENDA                     = 13,
            INSERT_AZIENDA_FAILED               = 14,
            UPDATE_AZIENDA_FAILED               = 15,
            EX_INSERT_AZ                        = 16,
            EX_UPDATE_AZ                        = 17,
            EX_GET_AZ                           = 18,
            EX_EXIST_AZ_BY_ID                   = 19,
            EX_GET_AZ_BY_ID                     = 20,
            EX_EXIST_AZ_BY_IDPRIMO              = 21,
            EX_GET_AZIENDE                      = 22,
            EX_DEL_AZ_BY_ID                     = 23,
            NO_ITEM_FOUND                       = 24,
            /// <summary>
            /// These mixed-case names are kept exactly as written when a value is turned into a
            /// string, because enum ToString returns the member name, so renaming a member changes
            /// any text built from it.
            /// </summary>
            Ex_ImportComUnica                   = 25,
            Ex_ImportAziendaFromPrimo           = 26,
            Ex_ImportCodaPrimo                  = 27,

            /// <summary>
            /// Numbering carries on from 27 to 28 across the blank line. Each value is set
            /// explicitly, so moving lines does not change any code. A new member should take the
            /// next free number (72) so that values stay unique, since duplicate values would make
            /// ToString return either name.
            /// </summary>
            EX_INSERT_INV                       = 28,
            EX_UPDATE_INV                       = 29,
            EX_UPDATE_TENT_FALL                 = 30,
            EX_UPD_STATO                        = 31,
            EX_GET_INV                          = 32,
            EX_GET_LIST_INV                     = 33,
            EX_DEL_INV_BY_ID                    = 34,
            EX_INSERT_SMS                       = 35,
            EX_UPD_SMS_BY_ID                    = 36,
            EX_GET_SMS_BY_ID                    = 37,
            EX_GET_LIST_SMS                     = 38,
            EX_DEL_SMS_BY_ID                    = 39,
            INVALID_LOGIN                       = 40,
            EX_SEND_SMS_MULTIPLI_IMM            = 41,
            EX_SEND_SMS                         = 42,
            EX_INSERT_LOG                       = 43, 
            EX_UPD_LOG                          = 44, 
            EX_GET_LOG_BY_ID                    = 45, 
            EX_GET_LIST_LOG                     = 46, 
            EX_GET_LIST_LOG_BY_ID_INVIO         = 47, 
            EX_DEL_LOG_BY_INVIO                 = 48,
            EX_DEL_LOG_BY_ID                    = 49,
            EX_SEND_SMS_MULTIPLI_NO_CREDIT      = 50,
            NO_CREDIT                           = 51,
            EX_SEND_SMS_MULTIPLI_IMM_NO_CREDIT  = 52,
            EX_SMS_TREND_ERROR_DELETING_SMS     = 53,
            EX_SEND_SMS_NO_CREDIT               = 54,
            EX_SMS_DELETE_FAILED                = 55,
            NO_INTERNET_CONNECTION_FOUND        = 56,
            EX_DEL_SMS                          = 57,
            EX_DEL_EMAIL_BY_ID                  = 58,
            EX_EXIST_EMAIL_BY_ID                = 59,
            EX_UPDATE_EMAIL                     = 60,
            EX_INSERT_EMAIL                     = 61,
            EX_SMS_TREND_LOGIN                  = 62,
            EX_SEND_EMAIL                       = 63,
            EX_EMAIL_DELETE_FAILED              = 64,
            CONF_FILE_NOT_FOUND                 = 65,
            CANT_CONNECT_PRIMO_DB               = 66,
            CANT_SEND                           = 67,
            CANT_SEND_SMS                       = 68,
            EXCEPTION_ERROR                     = 69,
            CANT_RESET_TABINI                   = 70,
            /// <summary>
            /// PTLogSupp uses this member when a write is attempted before InitLogManager. "Custom
            /// Error: " + eStato.INITIALIZE_LOGGER produces "Custom Error: INITIALIZE_LOGGER",
            /// which is the name, not 71.
            /// </summary>
            INITIALIZE_LOGGER                   = 71
        }

        #endregion
    }
}
