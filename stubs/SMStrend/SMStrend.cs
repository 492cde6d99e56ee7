// Stand-in for the SMStrend SMS gateway client library: a connection logs in to the gateway,
// reads the credits, sends an SMS to its recipients (now or at a scheduled time), reads the state
// of each recipient by order id and removes a scheduled SMS. Only the members 010_BralaVel calls.
// The gateway's address is the app setting "SMStrendUrl" (environment SMSTREND_URL first),
// http://127.0.0.1:18769/ when unset. The gateway refuses a bad login or a send beyond the credit:
// that comes back as SMSCRemoteException; a gateway that can't be reached as SMSCException.
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Configuration;
using System.Globalization;
using System.IO;
using System.Net;
using System.Text;

namespace SMStrend
{
    public enum SMSType { GOLD_PLUS, OTHER }

    public enum CreditType { GOLD_PLUS, FOREIGN, OTHER }

    public class Credit
    {
        public CreditType CreditType { get; set; }
        public int Count { get; set; }
    }

    public class MessageStatus
    {
        public enum SMSStatus
        {
            Accepted, Sent, Delivered, Failed, TooLate, MaxThreadSessionLimitPerABDone, MaxDailyLimitPerNetworkDone,
            InvalidCellularNetworkPrefix, InvalidDestinationPhoneNumber, Pending, Unknown
        }

        public string Recipient { get; set; }
        public SMSStatus Status { get; set; }
    }

    public class SendResult
    {
        public int CountSentSMS { get; set; }
    }

    public class SMS
    {
        private readonly List<string> m_cRecipients = new List<string>();

        public SMSType TypeOfSMS { get; set; }
        public string Message { get; set; }
        public string SMSSender { get; set; }
        public DateTime ScheduledDelivery { get; set; }
        public string OrderId { get; set; }
        public IList<string> Recipients { get { return m_cRecipients; } }

        public void addSMSRecipient(string csNumber)
        {
            m_cRecipients.Add(csNumber);
        }
    }

    public class SMSCException : Exception
    {
        public SMSCException(string csMessage, Exception cInner = null) : base(csMessage, cInner) { }
    }

    public class SMSCRemoteException : SMSCException
    {
        public SMSCRemoteException(string csMessage) : base(csMessage) { }
    }

    public abstract class SMSCConnection
    {
        protected string m_csSession;

        public bool isConnected()
        {
            return m_csSession != null;
        }

        public abstract List<Credit> getCredits();
        public abstract SendResult sendSMS(SMS cSms);
        public abstract List<MessageStatus> getMessageStatus(string csOrderId);
        public abstract bool RemoveScheduledMsg(string csOrderId);
        public abstract void logout();
    }

    public class SMSCHTTPConnection : SMSCConnection
    {
        public SMSCHTTPConnection(string csUser, string csPassword)
        {
            m_csSession = Call("login", new NameValueCollection { { "user", csUser }, { "pwd", csPassword } }).Trim();
        }

        public override List<Credit> getCredits()
        {
            List<Credit> cList = new List<Credit>();
            foreach (string[] vcLine in Lines(Call("credits", Session())))
            {
                CreditType kType;
                if (!Enum.TryParse(vcLine[0], out kType)) kType = CreditType.OTHER;
                cList.Add(new Credit { CreditType = kType, Count = int.Parse(vcLine[1], CultureInfo.InvariantCulture) });
            }
            return cList;
        }

        public override SendResult sendSMS(SMS cSms)
        {
            NameValueCollection cForm = Session();
            cForm["type"] = cSms.TypeOfSMS.ToString();
            cForm["sender"] = cSms.SMSSender ?? string.Empty;
            cForm["message"] = cSms.Message ?? string.Empty;
            cForm["order_id"] = cSms.OrderId ?? string.Empty;
            cForm["scheduled"] = cSms.ScheduledDelivery.ToString("yyyy-MM-ddTHH:mm:ss", CultureInfo.InvariantCulture);
            cForm["recipients"] = string.Join(",", cSms.Recipients);
            return new SendResult { CountSentSMS = int.Parse(Call("send", cForm).Trim(), CultureInfo.InvariantCulture) };
        }

        public override List<MessageStatus> getMessageStatus(string csOrderId)
        {
            NameValueCollection cForm = Session();
            cForm["order_id"] = csOrderId;
            List<MessageStatus> cList = new List<MessageStatus>();
            foreach (string[] vcLine in Lines(Call("status", cForm)))
            {
                MessageStatus.SMSStatus kStatus;
                if (!Enum.TryParse(vcLine[1], out kStatus)) kStatus = MessageStatus.SMSStatus.Unknown;
                cList.Add(new MessageStatus { Recipient = vcLine[0], Status = kStatus });
            }
            return cList;
        }

        public override bool RemoveScheduledMsg(string csOrderId)
        {
            NameValueCollection cForm = Session();
            cForm["order_id"] = csOrderId;
            return Call("remove", cForm).Trim() == "true";
        }

        public override void logout()
        {
            if (m_csSession == null) return;
            Call("logout", Session());
            m_csSession = null;
        }

        private NameValueCollection Session()
        {
            if (m_csSession == null) throw new SMSCException("Not connected");
            return new NameValueCollection { { "session", m_csSession } };
        }

        private static IEnumerable<string[]> Lines(string csText)
        {
            foreach (string csLine in csText.Split('\n'))
                if (csLine.Trim().Length > 0) yield return csLine.TrimEnd('\r').Split('\t');
        }

        private static string Call(string csAction, NameValueCollection cForm)
        {
            string csBase = Environment.GetEnvironmentVariable("SMSTREND_URL") ?? ConfigurationManager.AppSettings["SMStrendUrl"] ?? "http://127.0.0.1:18769/";
            using (WebClient cClient = new WebClient())
            {
                try
                {
                    return Encoding.UTF8.GetString(cClient.UploadValues(csBase.TrimEnd('/') + "/" + csAction, cForm));
                }
                catch (WebException ex)
                {
                    HttpWebResponse cResp = ex.Response as HttpWebResponse;
                    if (cResp == null) throw new SMSCException("SMS gateway not reachable: " + ex.Message, ex);
                    using (StreamReader cReader = new StreamReader(cResp.GetResponseStream(), Encoding.UTF8))
                        throw new SMSCRemoteException(cReader.ReadToEnd());
                }
            }
        }
    }
}
