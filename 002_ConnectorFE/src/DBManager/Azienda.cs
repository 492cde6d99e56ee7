/*
 * Plain data holder for one company record: an identifier string, AZ-prefixed string fields, a
 * MsgToPrimo string and two short fields, AZHideEvents and AZLENCOD. It has no behaviour or
 * validation, so the strings start as null and the shorts as zero until a caller sets them.
 */
#region Namespaces



#endregion

namespace ConnectorFE.DBManager
{
	public class Azienda
	{
		public string IDAzienda { get; set; }

		public string AZWToken { get; set; }
		public string AZWMachine { get; set; }
		public string AZWSUsr { get; set; }
		public string AZWUPS { get; set; }
		public string MsgToPrimo { get; set; }

		public short AZHideEvents { get; set; }


		public string AZRAGAZI { get; set; }
		public string AZINDAZI { get; set; }
		public string AZLOCAZI { get; set; }
		public string AZCAPAZI { get; set; }
		public string AZPROAZI { get; set; }

		public string AZPIVAZI { get; set; }
		public string AZCODFISAZI { get; set; }
		public string AZTELEFO { get; set; }
		public string AZTELFAX { get; set; }
		public string AZINDWEB { get; set; }

		public string AZ_EMAIL { get; set; }

		public string AZRIFERI { get; set; }
		public string AZTIPATT { get; set; }

		public string AZVERDB { get; set; }
		public string AZSYNCROWEB { get; set; }
		public string AZSYNCROAPP { get; set; }
		public short AZLENCOD { get; set; }
	}
}
