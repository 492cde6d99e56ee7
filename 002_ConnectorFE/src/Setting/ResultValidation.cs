/*
 * Result of an operation: a Status flag and optional Info text.
 */
namespace ConnectorFE.Setting
{
	public class ResultValidation
	{
		public bool Status { get; set; }
		public string Info { get; set; }

	}
}
