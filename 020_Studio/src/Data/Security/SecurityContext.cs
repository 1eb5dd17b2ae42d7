using Studio.Data.Model.Configuration;

namespace Studio.Data.Security
{
    public static class SecurityContext
    {
        //utilisé pour éviter de renvoyer trop de fois mot de passe défaut device
        public enum ExchangeStatus
        {
            /// <summary>
            /// Le MDPdef a deja ete envoye
            /// </summary>
            DefaultPasswordSended, 
            /// <summary>
            /// Le MDP utilisateur a ete envoye
            /// </summary>
            UserPasswordSended, 
            Idle,
            /// <summary>
            /// The user gave the credentials asked for
            /// </summary>
            Done,
            /// <summary>
            /// The user cancelled the credentials prompt
            /// </summary>
            Aborted
        }

        static SecurityContext()
        {
            // Starts Idle so the first exchange can send the default password.
            PasswordExchangeStatus = ExchangeStatus.Idle;
        }

        public static ExchangeStatus PasswordExchangeStatus
        {
            get;
            set;
        }

        public static DataDevice DeviceContext
        {
            get;
            set;
        }

        public static string ContextDefaultPassword
        {
            get;
            set;
        }

		public static bool SendDefaultPassword
		{
			get
			{
				// Read from application settings on every access, so a change in settings takes
				// effect without restart of this class.
				return (Studio.Settings.Properties.Settings.Default.SendDefaultPassword);
			}
		}
    }
}
