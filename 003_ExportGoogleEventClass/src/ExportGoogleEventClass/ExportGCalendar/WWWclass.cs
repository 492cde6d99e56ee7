using System;
using System.Net;
using System.Net.Sockets;


namespace ExportGoogleEventClass.ExportGCalendar
{
    /// <summary>
    /// Queries the SNTP server named by the NtpServer application setting.
    /// </summary>
    public class WWWClass
    {
        // funzione totalmente copiata da internet
        public static DateTime GetNetworkTime()
        {
            try
            {
                const int SNTP_PORT = 123;
                string sntServer = System.Configuration.ConfigurationManager.AppSettings["NtpServer"];

                //Data di Input/ Output che contiene le info date e ora
                // per semplicità la sua lunghezza è 48 anche se ce ne servono solo 47
                byte[] dataTime = new byte[48];

                //Il primo byte del  datatime ha come prima info le infomazioni circa
                //il nostro server di riferimento di tempo, quindi gli setto 27 (standard)
                // che sta per indicare che è un server di presa di info tempo
                dataTime[0] = 27;

                //ora li uso per richiamare l'host unico indirizzo
                IPAddress[] addresslist = Dns.GetHostEntry(sntServer).AddressList;

                //Richiamo la porta 123 di riferimento per
                //il servizio di datatime
                IPEndPoint ep = new IPEndPoint(addresslist[0], SNTP_PORT);

                //Creo una socket di rete per la connessione del client con il giusto indirizzo
                //potendo usare socket dgram" e UDP, (123) 
                //caratteristicche necessarie x un buon collegamento datetime 
                Socket s = new Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp);

                //establish the connection
                s.Connect(ep);
                // Without this timeout, Receive would block indefinitely if the server does not
                // answer. 3000 ms raises a SocketException that leads to the local-time fallback.
                s.ReceiveTimeout = 3000;
                //Send the data to receive datatime info
                s.Send(dataTime);

                //receive the datatime information
                s.Receive(dataTime);

                //Setting per chiudere il collegamento
                s.Close();

                //Il datatime formattando i dati tramite gli index
                //i due arrays avranno ottenuto le info dal server "sntpserver"
                ulong intPart = BitConverter.ToUInt32(dataTime, 40);
                // Bytes 40 to 47 are the transmit timestamp: seconds since 1900 and a 32-bit
                // binary fraction. Both are big-endian on the wire.
                ulong fractPart = BitConverter.ToUInt32(dataTime, 44);

                //i due arrays devono ora combinarsi per avere i valori di tempo corretti
                intPart = SwapEndianness(intPart);
                fractPart = SwapEndianness(fractPart);

                // The fraction is scaled to milliseconds by fract×1000/2^32. For example,
                // 0x80000000 gives 500 ms.
                var milliseconds = (intPart * 1000) + ((fractPart * 1000) / 0x100000000UL);
                var networkDateTime = (new DateTime(1900, 1, 1, 0, 0, 0, DateTimeKind.Utc)).AddMilliseconds((long)milliseconds);

                return networkDateTime.ToLocalTime();
            }
            catch (Exception)
            {
                return DateTime.Now;
            }
        }

        /// <summary>
        /// Reverses the four low bytes. For example, 0x11223344 becomes 0x44332211. Higher bits are
        /// dropped.
        /// </summary>
        static uint SwapEndianness(ulong x)
        {
            return (uint)(((x & 0x000000ff) << 24) +  ((x & 0x0000ff00) << 8) +  ((x & 0x00ff0000) >> 8) +  ((x & 0xff000000) >> 24));
        }

    } // class
} // namespace
