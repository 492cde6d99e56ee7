/*
 * Builds an authorized Google Calendar client for the account in the view model's SyncEmail. The
 * OAuth client secrets come from an embedded resource. They go through a broker subclass that sets
 * the scopes and token store, and then through a code flow that adds the e-mail as a login hint.
 * Google's installed-app helper reuses a stored token for that user when one is usable, and
 * otherwise runs browser consent through a local loopback receiver.
 */
using Google.Apis.Auth.OAuth2;
using Google.Apis.Auth.OAuth2.Flows;
using Google.Apis.Auth.OAuth2.Requests;
using Google.Apis.Calendar.v3;
using Google.Apis.Http;
using Google.Apis.Services;
using Google.Apis.Util;
using Google.Apis.Util.Store;
using TelmeRen.Properties;
using TelmeRen.Resources.UI.Controls.VM;
using TelmeRen.Utils.Lib;
using System;
using System.IO;
using System.Threading;
using System.Threading.Tasks;

namespace TelmeRen.Authentication
{
    class Auth
    {
        static string ApplicationName = "telmeren";
        public static CalendarService GoogleService()
        {
			try
			{
                // Both scopes are requested together and later joined with spaces into the single
                // scope parameter of the authorization URL.
                var scopes = new[] { CalendarService.Scope.Calendar, CalendarService.Scope.CalendarReadonly };
				UserCredential credential;

                byte[] buffer = Properties.Resources.client_secret;
                // The same address serves twice: as the key under which the token is saved in the
                // data store, and as the login hint.
                var userMail = ViewModelClass.Instance.SyncEmail;

                using (var stream =
					 new MemoryStream(buffer))
				{
					var secrets = GoogleClientSecrets.Load(stream);
                    // .Result blocks the calling thread until consent finishes or fails. A failure
                    // arrives here wrapped in an AggregateException and is handled by the catch
                    // below.
                    credential = TelmeRenOAuth2WebAuthBroker.AuthorizeAsync(
						 secrets.Secrets,
                         scopes,
                         userMail,
						 CancellationToken.None,
						 new FileDataStore("Primo.GoogleCalendar.Auth.Store")).Result;
				}
				// Create Google Calendar API service.
				var service = new CalendarService(new BaseClientService.Initializer()
				{
					HttpClientInitializer = credential,
					ApplicationName = Auth.ApplicationName
				});
				return service;
			}
			catch (Exception ex)
			{
				Log.Write(ex, false);
				// Any failure in building the service, including declined consent, is logged and
				// then ends the whole application with exit code 0.
				Environment.Exit(0);
				return null;
			}



		}

        public class TelmeRenOAuth2WebAuthBroker : GoogleWebAuthorizationBroker
        {
         

            public static async Task<UserCredential> AuthorizeAsync(ClientSecrets clientSecrets, System.Collections.Generic.IEnumerable<string> scopes, string user, CancellationToken taskCancellationToken, IDataStore dataStore = null)
            {
              
                var initializer = new GoogleAuthorizationCodeFlow.Initializer()
                {
                    ClientSecrets = clientSecrets
                };

             
                return await AuthorizeAsyncCore(initializer, scopes, user, taskCancellationToken, dataStore).ConfigureAwait(false); 
            }

            private static async Task<UserCredential> AuthorizeAsyncCore(GoogleAuthorizationCodeFlow.Initializer initializer, System.Collections.Generic.IEnumerable<string> scopes, string user, CancellationToken taskCancellationToken, IDataStore dataStore = null)
            {
          
                initializer.Scopes = scopes;
                // When no store is passed, tokens go to a FileDataStore under the broker's
                // inherited Folder.
                initializer.DataStore = dataStore ?? new FileDataStore(Folder);
               
                var flow = new TelmeRenCodeFlow(initializer,user);
                return await new AuthorizationCodeInstalledApp(flow, new LocalServerCodeReceiver()).AuthorizeAsync(user, taskCancellationToken).ConfigureAwait(false);
            }


        }

          /// <summary>
          /// Differs from the base Google flow only in the authorization URL it builds.
          /// </summary>
          public class TelmeRenCodeFlow : GoogleAuthorizationCodeFlow
        {
            private readonly string userId;
            public TelmeRenCodeFlow(Initializer initializer, string userId) : base(initializer)
            {
                this.userId = userId;
            }

            public override AuthorizationCodeRequestUrl CreateAuthorizationCodeRequest(string redirectUri)
            {
                // LoginHint pre-selects the configured account on the consent page. RedirectUri is
                // whatever the local server receiver is listening on.
                return new GoogleAuthorizationCodeRequestUrl(new Uri(AuthorizationServerUrl))
                {
                    ClientId = ClientSecrets.ClientId,
                    Scope = string.Join(" ", Scopes),
                    LoginHint = userId, 
                    RedirectUri = redirectUri
                };
            }

        }

    }
}
