using System.Collections.Generic;

using Studio.Data.Library.Device.Connection;
using Magellis.Devices;

namespace Studio.Data.Library.Device.Command
{
    /// <summary>
    /// Base for device control sessions. All lists are created empty in the constructor, so they
    /// are never null. The breaker list is supplied by the caller and may be null.
    /// </summary>
    public abstract class AbstractCommandControl
    {

        #region Abstract definitions

        /// <summary>
        /// To Determine the maximum size of a new password
        /// </summary>
        /// <param name="passwordLength"></param>
        /// <returns></returns>
        public abstract bool DetermineCSPasswordMaxLength(ref int passwordLength);

        /// <summary>
        /// To Determine the maximum size of username
        /// </summary>
        /// <param name="usernameLength"></param>
        /// <returns></returns>
        public abstract bool DetermineCSUsernameMaxLength(ref int usernameLength);

        /// <summary>
        /// To Extract the supported username (filled in the given List)
        /// </summary>
        public abstract bool ExtractCSAvailableUsernames(List<string> availableUsernames);

        /// <summary>
        /// To Extract the major version of the Communication Setup
        /// </summary>
        /// <param name="csVersion">returning major version</param>
        /// <returns></returns>
        public abstract bool ExtractCSVersion(ref int csVersion);

        /// <summary>
        /// To check the SAT feature is supported
        /// </summary>
        /// <param name="isSATSupported">returning 'supported' status</param>
        /// <returns></returns>
        public abstract bool DetermineCSSATSupported(ref bool isSATSupported);

        /// <summary>
        /// To Extract the username of the last user who logged in
        /// </summary>
        /// <param name="username">returning username</param>
        /// <param name="defaultPasswordAllowed">indicating the default password is allowed</param>
        /// <returns></returns>
        public abstract bool ExtractCSCurrentlyLoggedInUsername(ref string username, bool defaultPasswordAllowed);
        
        #endregion
        
        #region Commands

        public List<ICommand> Commands { get; private set; }

        public List<ICommand> SclCommands { get; private set; }

        public List<ICommand> ControlInputsCommands { get; private set; }

        public Dictionary<string, string> SclDetails { get; private set; }

        public List<ICommand> Groups { get; private set; }

        public Dictionary<string, string> Properties { get; private set; }

        #endregion

        #region Device info
        public bool Canceled { get; set; }

        public bool DeviceSupported { get; set; }

        public IConnectionProxy Connection { get; set; }

        public List<int> PasswordLimits { get; protected set; }

        public ABreakerList Breakers { get; private set; }

        public List<PortsListItem> DevicePorts { get; private set; }

        #endregion

        #region Operations
        /// <summary>
        /// Load device information
        /// </summary>
        /// <returns></returns>
        public abstract bool Load();

        /// <summary>
        /// Close device
        /// </summary>
        /// <returns></returns>
        public abstract bool Close();

        /// <summary>
        /// Load Properties
        /// <returns></returns>
        protected abstract bool LoadProperties();

        /// <summary>
        /// Load Groups
        /// <returns></returns>
        protected abstract bool LoadGroups();

        /// <summary>
        /// Load Commands
        /// <returns></returns>
        public abstract bool LoadCommands();

        /// <summary>
        /// Load SCL Commands
        /// <returns></returns>
        public abstract bool LoadSclCommands();

        /// <summary>
        /// Load Breakers
        /// <returns></returns>
        public abstract bool LoadBreakers();

        /// <summary>
        /// Load Ports
        /// </summary>
        /// <returns></returns>
        public abstract bool LoadPorts();

        /// <summary>
        /// Refresh all the breakers list;
        /// </summary>
        /// <returns>boolean</returns>
        public abstract bool RefreshBreakers();

        /// <summary>
        /// Refresh Information about control groups
        /// </summary>
        /// <returns>boolean</returns>
        public abstract bool LoadControlInputsCommands();

        #endregion

        #region LAC and LAP Settings

        /// <summary>
        /// Returns OnlineOperations available on device in current mode
        /// e.g. if ControlLevel = 0, CONFIG=0 and DISTUR=0 then this method returns 211 (= 128+64+16+2+1)
        /// The available operations are retrieved thanks to the reply flag returned by the GROUP command.
        /// </summary>
        public abstract OnlineOperations OnlineActiveFeatures { get; }

        /// <summary>
        /// Returns OnlineOperations corresponding to features disabled or not available on device.
        /// e.g. in previous example this method will returns 394 (= 256+128+8+4+2)
        /// </summary>
        public abstract OnlineOperations OnlineInactiveFeatures { get; }

        public abstract string GetReasonOfOnlineInactiveFeatures(OnlineOperations operation);
        #endregion

        #region Mimic and Strategy 

        /// <summary>
        /// Stored but never read; the count is taken from ControlLevelsList instead.
        /// </summary>
        private int mNumberOfControlLevels;

        /// <summary>
        /// The current control level.
        /// </summary>
        public int CurrentControlLevel { get; protected set; }

        /// <summary>
        /// The available control levels in the device
        /// </summary>
        public List<int> ControlLevelsList { get; private set; }

        /// <summary>
        /// Number of control levels available on the device.
        /// </summary>
        public int NumberOfControlLevels
        {
            get
            {
                // This returns the list count, not the value last assigned to the property.
                return this.ControlLevelsList.Count;
            }
            protected set 
            {
                this.mNumberOfControlLevels = value;
                // Appends 0..value-1 without clearing first, so setting the property twice adds
                // duplicate entries. Example: 3 then 2 leaves [0,1,2,0,1].
                for (int i = 0; i < value; i++)
                {
                    this.ControlLevelsList.Add(i);
                }
            }
        }
        #endregion

        /// <summary>
        /// Constructor.
        /// </summary>
        protected AbstractCommandControl(ABreakerList breakers)
        {
            // The caller owns the breaker list; it is not copied and may be null.
            this.Breakers = breakers;
            this.ControlLevelsList = new List<int>();
            this.Commands = new List<ICommand>();
            this.Groups = new List<ICommand>();
            this.Properties = new Dictionary<string, string>();
            this.DevicePorts = new List<PortsListItem>();
            this.PasswordLimits = new List<int>();
            this.SclDetails = new Dictionary<string, string>();
            this.SclCommands = new List<ICommand>();
            this.ControlInputsCommands = new List<ICommand>();
        }

        #region IOperationProxy implementation
        /// <summary>
        /// Cancel any currently running operation
        /// </summary>
        public void Cancel()
        {
            // Only sets the flag; running operations must check Canceled themselves, and nothing
            // here resets it.
            Canceled = true;
        }
        #endregion
    }
}
