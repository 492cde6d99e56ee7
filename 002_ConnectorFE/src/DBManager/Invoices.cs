/*
 * Builds one invoice from section objects, each of its own type, plus the SoggettoEmittente
 * string. Nothing is created by default, so every section is null until assigned.
 */
#region Namespaces



#endregion

namespace ConnectorFE.DBManager
{
	public class Invoices
	{
		public Invoice_DatiTrasmissione DatiTrasmissione { get; set; }

		public Invoice_CedentePrestatore CedentePrestatore { get; set; }

		public Invoice_RappresentanteFiscale RappresentanteFiscale { get; set; }

		public Invoice_CessionarioCommittente  CessionarioCommittente{ get; set; }

		public Invoice_TerzoIntermediarioOSoggettoEmittente  TerzoIntermediarioOSoggettoEmittente{ get; set; }
		public string SoggettoEmittente { get; set; }

		
	}
}
