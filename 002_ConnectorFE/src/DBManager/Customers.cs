/*
 * Plain data holder for one customer record, with string fields for identity, address and
 * contacts. DateOfBirth is a string, so no date parsing or format check happens here, and Active
 * is false until set.
 */
#region Namespaces



#endregion

namespace ConnectorFE.DBManager
{
	public class Customers
	{
		public string Code { get; set; }
		public string Description { get; set; }
		public string Name { get; set; }

        public string Surname { get; set; }

		public string Alias { get; set; }
		public string FiscalCode { get; set; }

		public string DateOfBirth { get; set; }
		public string Sex { get; set; }
		public string Address { get; set; }
		public string PostalCode { get; set; }
		public string City { get; set; }
		public string Area { get; set; }
		public string Mobile { get; set; }

		public string Email { get; set; }
		public string WebSite { get; set; }


		public bool Active { get; set; }


	}
}
