/*
 * Sends HTML email through System.Net.Mail, using an SmtpClient built on each call from the host
 * and port text passed in. Both methods mark the message high priority, set the sender address and
 * display name, and add a NetworkCredential only when both user and password are non-empty. Any
 * exception during building or sending is logged through PTLogSupp and turned into a failure
 * result, with the exception message placed in csError. SendFailedEmail returns a bool and can fan
 * out to several blind-copy recipients. SendEmailMarketing returns an eStato, addresses one
 * recipient string and can add file attachments.
 */
using System;
using System.Linq;
using System.Net.Mail;
using System.Net;

using MailSender;
using MailSender.Status; 
using MailSender.Utility;

namespace MailSender
{
    public static class CPTSendMail
    {

        public static bool SendFailedEmail(String csHtmlBody,
                                        String csFrom,
                                        String csFromName,
                                        String csEmailTo,
                                        String csSubject,
                                        String csUser,
                                        String csPwd,
                                        String csSmtp,
                                        String csSmtpPort,
                                        out String csError)
        {
            try
            {
                MailMessage mailMessage = new MailMessage();
                
                mailMessage.Body = csHtmlBody;
                mailMessage.IsBodyHtml = true;
                mailMessage.Priority = MailPriority.High; 

                MailAddress from = new MailAddress(csFrom, csFromName);
                mailMessage.From = from;

                // arr email 
                if(csEmailTo.Contains(";"))
                {
                    string[] csArrEmail = csEmailTo.Split(';');
                    foreach (string csEmail in csArrEmail)
                        if(!string.IsNullOrEmpty(csEmail))
                            mailMessage.Bcc.Add(csEmail);
                }
                else                    
                    mailMessage.To.Add(csEmailTo);

                mailMessage.Subject = csSubject;

                SmtpClient smtpClient = new SmtpClient();
                smtpClient.Host = csSmtp;
                // Convert.ToInt32 throws on non-numeric text and yields 0 for null, which the Port
                // setter rejects. In either case the catch returns false with the exception
                // message.
                smtpClient.Port = Convert.ToInt32(csSmtpPort);

                if(!String.IsNullOrEmpty(csUser) && 
                   !String.IsNullOrEmpty(csPwd))
                    smtpClient.Credentials = new NetworkCredential(csUser, csPwd);

                 smtpClient.Send(mailMessage);

                 // On success csError still receives a fixed text, so callers must use the return
                 // value, not csError, to tell the outcome.
                 csError = "Email inviata correttamente";
                 return true; 
            }
            catch (Exception ex)
            {
                PTLogSupp.WriteLogException(ex);

                csError = ex.Message;
                return false;
            }

        }

        public static eStato 
                      SendEmailMarketing(String csHtmlBody,
                                        String csFrom,
                                        String csFromName,
                                        String csEmailTo,
                                        String csSubject,
                                        String csUser,
                                        String csPwd,
                                        String csSmtp,
                                        String csSmtpPort,
                                        String csAllegati,
                                        out String csError)
        {
            try
            {
                MailMessage mailMessage = new MailMessage();

                mailMessage.Body = csHtmlBody;
                mailMessage.IsBodyHtml = true;

                MailAddress from = new MailAddress(csFrom, csFromName);
                mailMessage.From = from;

                // csEmailTo is passed to To.Add as one string, without the ';' handling that
                // SendFailedEmail applies.
                mailMessage.To.Add(csEmailTo);

                mailMessage.Priority = MailPriority.High;
                mailMessage.Subject = csSubject;


                SmtpClient smtpClient = new SmtpClient();
                smtpClient.Host = csSmtp;
                smtpClient.Port = Convert.ToInt32(csSmtpPort);

                if (!String.IsNullOrEmpty(csUser) &&
                   !String.IsNullOrEmpty(csPwd))
                    smtpClient.Credentials = new NetworkCredential(csUser, csPwd);


                // allegati
                if (!String.IsNullOrEmpty(csAllegati))
                {
                    string[] filesArr = csAllegati.Split(';');
                    foreach (string csFileAttachFullPath in filesArr)
                    {
                        Attachment attachFiles = new Attachment(csFileAttachFullPath);
                        mailMessage.Attachments.Add(attachFiles);
                    }
                }

                smtpClient.Send(mailMessage);

                csError = "Email inviata correttamente";
                return eStato.SUCCESS;
            }
            catch (Exception ex)
            {
                PTLogSupp.WriteLogException(ex);

                csError = ex.Message;
                return eStato.EX_SEND_EMAIL; 
            }
        }




    }
}
