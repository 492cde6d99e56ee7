/*
 * Machine description: lists of MAC, IPv6 and IPv4 address strings, and two executable version
 * strings.
 */
#region Namespaces

using System.Collections.Generic;

#endregion

namespace ConnectorFE.DBManager
{
	public class MacchinaPC_Azienda
	{
		public List<string> PC_MacAddress { get; set; }
		public List<string> PC_IPv6 { get; set; }
		public List<string> PC_IPv4 { get; set; }

		public string PCPrimoExe_Version { get; set; }
		public string PCExe_Version { get; set; }

	}
}
