/*
 * Static holder for the current authentication data and a login-attempt counter. GetTrustClient
 * builds a web client under a lock. It adds proxy credentials when DriverSettings asks for proxy
 * authentication, and user credentials when AuthObject carries a username. The counter and flag
 * are plain static fields, changed by callers through the methods and properties below.
 */
using System.Diagnostics;
using System.Net;

namespace TORVATRA.Driver.Common
{
    [System.Diagnostics.CodeAnalysis.SuppressMessage("Gendarme.Rules.Maintainability", "AvoidSmallNamespaceRule", Justification = "TORVATRAAuth.cs contains base class for TORVATRA Auth Web Service")]
    [DebuggerDisplay("Password = {password}, User = {login}")]
    public sealed class TORVATRAAuth
    {
        private const int MAX_AUTH_ATTEMPTS = 3;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private const string anonymous = "anonymous";        

        private TORVATRAAuth()
        {
        }

        public static string AnonymousUser
        {
            get
            {
                return anonymous;
            }
        }

        public static ServiceSharedClasses.AuthData AuthObject { get; set; }

        public static bool AskForAuth
        {
            get
            {
                return askForAuth;
            }
            set
            {
                // Turning the prompt on sets the counter to zero, whereas ResetCounter sets it to
                // the maximum of three.
                if (value == true)
                {
                    authAttemptsCounter = 0;
                }
                askForAuth = value;
            }
        }

        public static int AttemptsCounter
        {
            get
            {
                return authAttemptsCounter;
            }
        }
                
        public static TORVATRAWebClient GetTrustClient()
        {
            lock(lockObj)
            {
                TORVATRAWebClient client = new TORVATRAWebClient();

                if (DriverSettings.UseProxyAuthentication)
                {
                    client.Proxy.Credentials = new NetworkCredential(DriverSettings.ProxyLogin, DriverSettings.ProxyPassword);
                }

                // A null AuthObject also fails this cast, so GetTrustClient throws
                // NotSupportedException unless standard authentication data has been assigned.
                ServiceSharedClasses.StdAuthData stdAuthObject = AuthObject as ServiceSharedClasses.StdAuthData;

                if(stdAuthObject == null)
                {
                    throw new System.NotSupportedException();
                }                

                // With a null or empty username, no user credentials are set and the client keeps
                // its own default credentials.
                if (!string.IsNullOrEmpty(stdAuthObject.Username))
                {
                    client.Credentials = new NetworkCredential(stdAuthObject.Username, stdAuthObject.Password);
                }
                return client;
            }
            
        }                

        public static void ResetCounter()
        {
            authAttemptsCounter = MAX_AUTH_ATTEMPTS;
        }

        public static void DecrementAttempts()
        {
            // Has no lower bound, so repeated calls take the counter below zero.
            authAttemptsCounter--;
        }
        private static bool askForAuth = true;
        private static int authAttemptsCounter = MAX_AUTH_ATTEMPTS;
        private static object lockObj = new object();
    }
}
