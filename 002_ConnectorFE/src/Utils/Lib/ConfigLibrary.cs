#region Namespaces

using System.Configuration;

#endregion
namespace ConnectorFE.Utils.Lib
{
    
	public class ConfigLibrary
	{
		#region Declatations

		public static bool IsDebugRelease
		{
			get
			{
				#if DEBUG
								return true;
				#else
											return false;
				#endif
			}
		}

		public static string TEST_ENV = (ConfigurationManager.AppSettings["TEST_Env"] == null) ? "Not Found" : ConfigurationManager.AppSettings["TEST_Env"];

		public static string DEPLOY_ENV = (ConfigurationManager.AppSettings["DEPL_Env"] == null) ? "Not Found" : ConfigurationManager.AppSettings["DEPL_Env"];

        public static string PUBLIC_ENV = "";
		#endregion

	}
}
