/*
 * Data holders for the transmission block of an invoice: string identifiers and codes, plus two
 * nested objects, one holding a country and a code and one holding a phone and an email. Invoices
 * reaches this block through its DatiTrasmissione property, and the nested objects stay null until
 * assigned.
 */
#region Namespaces



#endregion

namespace ConnectorFE.DBManager
{
	public class Invoice_DatiTrasmissione
	{


		public string IDTrasmittente { get; set; }
		public IDTrasmittenteType IDTrasmittente_Type { get; set; }

		public string ProgressivoInvio { get; set; }

		public string FormatoTrasmissione { get; set; }

		public string CodiceDestinatario { get; set; }

		public ContattiTrasmittenteType ContattiTrasmittente_Type { get; set; }

		public string PECDestinatario { get; set; }
	


	}

	public class IDTrasmittenteType
	{
		public string Trasmittente_IDPaese { get; set; }

		public string Trasmittente_IDCodice { get; set; }
	}

	
	public class ContattiTrasmittenteType
	{
		public string ContattiTrasmittente_Telefono { get; set; }
		public string ContattiTrasmittente_Email { get; set; }
	}
}
