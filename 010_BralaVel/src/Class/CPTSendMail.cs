/*
 * Two static methods build an HTML email and send it over SMTP with System.Net.Mail, using the
 * host, port, SSL flag and optional credentials passed in. SendFailedEmail reports the outcome as
 * a bool. SendEmailMarketing reports it as a Status.eStato value and also embeds images. It scans
 * the body for img tags, attaches each referenced file with a content id, and points the tag at
 * that id. It then adds any extra attachments listed in a semicolon-separated string. Both methods
 * put a text in csError on every path they handle and log caught exceptions.
 */
using System;
using Majestic12;
using System.Net.Mail;
using BralaVel.Utility;

namespace BralaVel.Class
{
    public static class CPTSendMail
    {

        /// <summary>
        /// Invia l'email di notifica a primo
        /// </summary>
        /// <param name="csHtmlBody">Il corpo dell'email</param>
        /// <param name="csFrom"></param>
        /// <param name="csFromName"></param>
        /// <param name="csEmailTo">A chi va inviata</param>
        /// <param name="csSubject">Soggetto dell'email</param>
        /// <param name="csError">Se esiste un errore, viene riportato in questo</param>
        public static bool SendFailedEmail(
                                            string csHtmlBody, 
                                            string csFrom     , 
                                            string csFromName , 
                                            string csEmailTo  , 
                                            string csSubject  ,
                                            string csUser     ,
                                            string csPwd      ,
                                            string csSmtp     , 
                                            string csSmtpPort , 
                                            bool   bUseSSL    , 
                                            out string csError
                                          )
        {
            // Every exception ends in this catch, which logs it and returns false with its message
            // in csError. That includes a malformed address and a non-numeric port rejected by
            // Convert.ToInt32.
            try
            {
                MailMessage message = new MailMessage();
                message.Body = csHtmlBody;
                message.IsBodyHtml = true;
                message.Priority = System.Net.Mail.MailPriority.High;
                MailAddress from = new MailAddress(csFrom, csFromName);
                message.From = from;

                if (csEmailTo.Contains(";"))
                {
                    string[] csListEmail = csEmailTo.Split(';');
                    foreach (var item in csListEmail)
                    {
                        if (!string.IsNullOrEmpty(item))
                            message.Bcc.Add(item);
                    }
                }
                else
                    message.To.Add(csEmailTo);

                message.Subject = csSubject;
                SmtpClient cSmtp;
                cSmtp = new SmtpClient();
                cSmtp.EnableSsl = bUseSSL;
                cSmtp.Host = csSmtp;
                cSmtp.Port = Convert.ToInt32(csSmtpPort);
                // Credentials are assigned only when both user and password are non-empty.
                // Otherwise the client keeps its default.
                if (!string.IsNullOrEmpty(csUser) && !string.IsNullOrEmpty(csPwd))
                    cSmtp.Credentials = new System.Net.NetworkCredential(csUser, csPwd);

             
                cSmtp.Send(message);
                // csError is filled on success too, so callers must test the return value rather
                // than whether csError is empty.
                csError = "Email inviata correttamente";
                return true;
            }
            catch (Exception ex)
            {
                csError = ex.Message;
                PTLogSupp.WriteLogException(ex);
                return false;
            }
        }

        public static Status.eStato SendEmailMarketing(
                                            string csHtmlBody,
                                            string csFrom,
                                            string csFromName,
                                            string csEmailTo,
                                            string csSubject,
                                            string csUser,
                                            string csPwd,
                                            string csSmtp,
                                            string csSmtpPort,
                                            string csAllegati,
                                            bool bUseSSL,
                                            out string csError
                                          )
        {
            csError = string.Empty;
            // Only SmtpException is caught below. Other failures propagate to the caller, such as
            // an image or attachment path that Attachment cannot open, or a bad address.
            try
            {
                MailMessage message = new MailMessage();

                //Bisogna tenere presente che le finestre spesso manmdano il testo con &quot;, comportando l'alterazione dei tag da convertire
                csHtmlBody = csHtmlBody.Replace("&quot;", "\"");

                //Converto l'HTL in emebedded image
                // Il sorgente sono le immagini correlate, ma devono assolutamente trtovarsi in locale, quindi le creo anziche' linkarle
                HTMLparser parser = new HTMLparser(csHtmlBody);
                // The parser was built on the body as it stood before the loop. Its tags still
                // come from that text while csHtmlBody is rewritten. The loop ends when
                // ParseNextTag returns null.
                HTMLchunk chunk = parser.ParseNextTag();
                int count = 0;

                while (chunk != null)
                {
                    // abbiamo trovato una immagine linkata
                    string tag = chunk.sTag;
                    tag = tag.ToLower();

                    // The tag name is lowercased first, so "IMG" and "Img" also match. Closing
                    // tags are ignored.
                    if (chunk.oType == HTMLchunkType.OpenTag && tag == "img")
                    {
                        string src = chunk.GetParamValue("src");
                        string srcWeb = src;

                        //Toglie eventuali errori di iniziaizone di richamo del file
                        if (src.Contains("file:///"))
                        {
                            src = src.Replace("file:///", string.Empty);
                            src = src.Replace("/", "\\");
                        }
                        
                        src = src.Replace("%20", " ");

                        // Creiamo un attachment
                        count++;
                        // Content ids are numbered in document order: the first image gets "img1",
                        // the second "img2". Every occurrence of the original src text in the body
                        // is then replaced with "cid:" plus that id.
                        Attachment cAtt = new Attachment(src);
                        string unixTime = "img" + count.ToString();
                        cAtt.ContentId = unixTime;
                        message.Attachments.Add(cAtt);
                        // sostituiamo il sorgente immagine nell'HTML per linkare il contentID inline

                        csHtmlBody = csHtmlBody.Replace(srcWeb, "cid:" + unixTime);
                    }

                    chunk = parser.ParseNextTag();
                }

                message.IsBodyHtml = true;
                MailAddress from = new MailAddress(csFrom, csFromName);
                message.From = from;

                if (csEmailTo.Contains(";"))
                {
                    string[] csListEmail = csEmailTo.Split(';');
                    foreach (var item in csListEmail)
                    {
                        if (!string.IsNullOrEmpty(item))
                            message.Bcc.Add(item);
                    }
                }
                else
                {
                    // An empty recipient is logged and returns EX_SEND_EMAIL before any message is
                    // sent.
                    if (!string.IsNullOrEmpty(csEmailTo))
                        message.To.Add(csEmailTo);
                    else
                    {
                        PTLogSupp.WriteLogInfo("Destinatario vuoto");
                        return Status.eStato.EX_SEND_EMAIL;
                    }             
                }
                
                message.Priority = System.Net.Mail.MailPriority.High;
                message.Subject = csSubject;
                SmtpClient cSmtp;
                cSmtp = new SmtpClient();
                cSmtp.EnableSsl = bUseSSL;
                cSmtp.Host = csSmtp;
                cSmtp.Port = Convert.ToInt32(csSmtpPort);
                if (!string.IsNullOrEmpty(csUser) && !string.IsNullOrEmpty(csPwd))
                    cSmtp.Credentials = new System.Net.NetworkCredential(csUser, csPwd);

                if (!string.IsNullOrEmpty(csAllegati))
                {
                    // Each non-empty path in the ';'-separated list is attached as a file, after
                    // the inline images.
                    string[] csListAllegati = csAllegati.Split(';');
                    foreach (var item in csListAllegati)
                    {
                        if (!string.IsNullOrEmpty(item))
                        {
                            Attachment AttachmentCopy = new Attachment(item);
                            message.Attachments.Add(AttachmentCopy);
                        }
                    }
                }

                // The body is assigned only now, after all cid replacements have been applied to
                // csHtmlBody.
                message.Body = csHtmlBody;
                cSmtp.Send(message);
                csError = "Email inviata correttamente";
                return Status.eStato.SUCCESS;
            }
            catch (SmtpException ex)
            {
                // Here csError receives the stack trace, not the exception message.
                csError = ex.StackTrace.ToString();
                PTLogSupp.WriteLogException(ex);
                return Status.eStato.EX_SEND_EMAIL;
            }
        }

    }
}
