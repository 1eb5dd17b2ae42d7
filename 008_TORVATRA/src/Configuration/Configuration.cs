using TORVATRA.Configuration.DMsServerAuth;
using TORVATRA.Driver.Common;
using TORVATRA.Driver.Encryption;
using TORVATRA.Driver.ServiceClasses;
using TORVATRA.Properties;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Xml;

namespace TORVATRA.Configuration
{
    /// <summary>
    /// Represents an template (of a library item - a docking point) which has been added to TORVATRA by a user.<br/>
    /// It defines a mapping between the current name of a template displayed by TORVATRA
    /// (which can be edited by a user) and a phisical name of the template file on a DM Server
    /// (which name cannot be edited by a user).
    /// </summary>
    internal class DMsTemplate : IEquatable<DMsTemplate>, IXmlWritable
    {
        #region Fields
        /// <summary>
        /// A name of a private XML element in the file with TORVATRA templates list
        /// which stores current template name.
        /// </summary>
        public const string NAME_NAME = "Name";
        /// <summary>
        /// A name of a private XML element in the file with TORVATRA templates list
        /// which stores template physical name.
        /// </summary>
        public const string PHYSICAL_NAME_NAME = "PhisicalName";

        /// <summary>
        /// A name of a private XML element in the file with TORVATRA templates list
        /// which tells whether a given template is active or not.
        /// </summary>
        public const string ACTIVE_NAME = "Active";
        #endregion

        #region Constructors
        /// <summary>
        /// Initializes a new instance of the <see cref="TORVATRA.Configuration.DMsTemplate" /> class.
        /// </summary>
        /// <param name="name">A name (displayed e.g. in the Library) which has been set by a user.</param>
        /// <param name="phisicalName">A file name under which a given template has been uploaded to a DM Server.</param>
        /// <param name="active">A boolean which tells whether a given template is currently active or not.</param>
        public DMsTemplate(string name, string phisicalName, bool active)
        {
            Name = name;
            PhisicalName = phisicalName;
            Active = active;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="TORVATRA.Configuration.DMsTemplate" /> class.
        /// </summary>
        /// <param name="path">Path to a template file which is to be added to TORVATRA.</param>
        /// <param name="protocol">A protocol type which should be used for creating a URI
        /// used when a template file is uploaded to a DM Server.</param>
        public DMsTemplate(string path, string protocol)
            : this(path, protocol, true)
        { }
        #endregion

        #region Properties
        /// <summary>
        /// A name (displayed in the Library) which has been set by a user.
        /// </summary>
        public string Name { get; private set; }

        /// <summary>
        /// A file name under which a given template has been uploaded to a DM Server
        /// (as well a path to a template file on the local disk).
        /// </summary>
        public string PhisicalName { get; private set; }

        /// <summary>
        /// A boolean which tells whether a given template is currently active or not
        /// (e.g. hidden templates are not take into account when a DM Server
        /// with installed templates of a certain Library Container is synchronized).
        /// </summary>
        public bool Active { get; set; }
        #endregion

        #region Methods
        /// <summary>
        /// Writes a given template data to the file with TORVATRA templates list
        /// </summary>
        /// <param name="writer">XmlWriter object writing to the file with TORVATRA templates list.</param>
        /// <exception cref="System.ArgumentNullException">The writer instance is null.</exception>
        public void WriteToXml(XmlWriter writer)
        {
            // The Name, PhisicalName and Active attribute names are what ReadTemplatesXmlFile
            // expects. Renaming one makes existing files unreadable.
            if (null == writer)
            {
                throw new ArgumentNullException("writer");
            }

            writer.WriteStartElement(XmlConfigNodeType.Template);
            writer.WriteAttributeString(NAME_NAME, Name);
            writer.WriteAttributeString(PHYSICAL_NAME_NAME, PhisicalName);
            // This writes "True" or "False", which the reader parses case-insensitively.
            writer.WriteAttributeString(ACTIVE_NAME, Active.ToString());
            writer.WriteEndElement();

        }

        /// <summary>
        /// Determines whether or not a template's Name equals to a specified name
        /// (i.e. determines whether or not a newly added template has an equal name
        /// to one or more already added templates).
        /// </summary>
        /// <param name="name">A name which is to be compared to a name of a given template.</param>
        /// <returns>True if a template's Name equals to a specified name, false otherwise.</returns>
        public bool NameEqualsTo(string name)
        {
            // This is an ordinal, case-sensitive comparison with no trimming, which differs from
            // Equals, where both names are trimmed. A null argument gives false. A null Name
            // throws.
            return Name.Equals(name);
        }

        /// <summary>
        /// Compares for equality the values of the fields (members) between two templates.
        /// </summary>
        /// <param name="other">The template that will be compared with the current instance.</param>
        /// <returns>true if the specified template is equal to the current template; otherwise, false.</returns>
        public bool Equals(DMsTemplate other)
        {
            if (null == other)
            {
                return false;
            }

            // Surrounding whitespace is ignored, so " a " and "a" are equal. The Active flag does
            // not take part in equality.
            bool nameEquals = Name.Trim().Equals(other.Name.Trim());
            bool phisicalNameEquals = PhisicalName.Trim().Equals(other.PhisicalName.Trim());

            return (nameEquals && phisicalNameEquals);
        }
        #endregion
    }

    #region DMs server file config

    /// <summary>
    /// A static wrapper for the individual DM Server items.
    /// </summary>
    internal static class DMsServersFile
    {
        #region Fields
        /// <summary>
        /// A name of the file with the individual DM Server items.
        /// </summary>
        private const string CONFIG_FILE_NAME = "Sources.xml";

        /// <summary>
        /// A file version.
        /// </summary>
        private const string FILE_VERSION = "1.0.0.0";

        /// <summary>
        /// A full path to the file with the individual DM Server items.
        /// </summary>
        private static string mPathToFile = string.Empty;
        #endregion

        #region Properties
        /// <summary>
        /// Gets the full path to the file with the individual DM Server items.
        /// </summary>
        public static string Path
        {
            get
            {
                // The path is computed on first use and cached for the process lifetime, so a
                // later change to the AppData location is not picked up.
                if (string.IsNullOrEmpty(mPathToFile))
                {
                    mPathToFile = System.IO.Path.Combine(AppData.UserAppDataProductPath(), ConfigFileName);                   
                }
                return mPathToFile;
            }
        }

        /// <summary>
        /// Gets a name of the file with the individual DM Server items.
        /// </summary>
        private static string ConfigFileName
        {
            get { return CONFIG_FILE_NAME; }
        }

        /// <summary>
        /// Gets a file version.
        /// </summary>
        private static string FileVersion
        {
            get { return FILE_VERSION; }
        }
        #endregion

        #region Methods
        /// <summary>
        /// Gets the all DM Server items data stored in the file.
        /// </summary>
        /// <returns></returns>
        public static List<DMsServer> GetSources()
        {
            // The built-in default server always comes first, followed by user servers from the
            // file in file order. Callers relying on index 0 get the default.
            List<DMsServer> sources = new List<DMsServer>();
            // Try to read the default DM Server's data
            sources.AddRange(GetDefaultSources());

            // Present - read it
            if (File.Exists(Path))
            {
                // Insert after the default one
                sources.AddRange(Read(Path));
            }

            return sources;
        }

        /// <summary>
        /// Gets only editable DM Server items data.
        /// </summary>
        /// <returns></returns>
        public static List<DMsServer> GetEditableSources()
        {            
            return GetSources().FindAll(TORVATRA.Helpers.Predicates.SearchAllEditable());
        }

        public static List<DMsServer> GetCheckedSources()
        {
            return GetSources().FindAll(TORVATRA.Helpers.Predicates.SearchAllChecked());
        }

        public static string DefaultFilename
        {
            // The name returns the default server's description, not a file name.
            get { return DefaultConfiguration.DefaultServerDescription; }
        }

        /// <summary>
        /// Saves the specified authentization data for the specified DM Server.
        /// </summary>
        /// <param name="authObj">Authentization data object.</param>
        /// <param name="host">A search reference to a specified DM Server.</param>
        /// <returns></returns>
        public static bool Save(DMsServerAuthBase authObj, string host)
        {            
            try
            {
                bool result = false;
                // Read all editable sources
                List<DMsServer> list = GetEditableSources();

                int i = 0;
                // Search for specified DM Server's sources
                for (; i < list.Count; i++)
                {
                    result = !string.IsNullOrEmpty(list[i].Path) && list[i].Path.StartsWith(host, StringComparison.InvariantCultureIgnoreCase);
                    if (result)
                    {
                        break; // Stop search
                    }
                }

                // DM Server for specified host's address has been found
                if (result)
                {                
                    // Only the authentication object is replaced. Id, Path and the other fields
                    // keep the values read from the file.
                    list[i].AuthObject = authObj;
                    // Replace the old data about a given DM Server with new auth parameters
                    return Write(list);
                }
                else
                {
                    return false;
                }                
            }
            catch (Exception) { return false; }
        }

        /// <summary>
        /// Writes specified sources of DM Server's into a file.
        /// </summary>
        /// <param name="sources">List of DM Server's sources.</param>
        public static bool Write(List<DMsServer> sources)
        {
            // The XML is built in memory first, because the file holds the encrypted form of the
            // whole document rather than XML written incrementally.
            StringWriter buffer = new StringWriter();
            StreamWriter fileStorage = null;

            try
            {
                XmlTextWriter writer = new XmlTextWriter(buffer);
                XmlDocument data = new XmlDocument();
                writer.WriteStartDocument();

                // Open configuration section
                writer.WriteStartElement(XmlConfigNodeType.Sources);
                writer.WriteAttributeString(XmlConfigNodeType.Version, FileVersion);

                // Write all data about DM Server's
                foreach (DMsServer item in sources)
                {
                    item.WriteToXml(writer);
                }
                                   
                writer.WriteEndDocument();
                string textPlain = buffer.ToString();
                // The entire document is encrypted as one string, and Read decrypts it with
                // the same method. Both sides must keep using the same EncryptionMethod or
                // existing files become unreadable.
                string textEncrypted = Rijndael.Encrypt(textPlain, Rijndael.EncryptionMethod.AESProvider);
                // Opening the StreamWriter truncates or creates the file, so it is opened only
                // once the encrypted text is ready.
                fileStorage = new StreamWriter(Path);
                fileStorage.Write(textEncrypted);                    
                return true;
            }
            catch (Exception ex)
            {
                // Errors are only logged at Debug level; the caller is told by the result that
                // the write failed.
                Logger.TORVATRALog.Debug(ex.ToString());
                return false;
            }
            finally
            {
                // Close file stream
                if (null != fileStorage)
                {
                    fileStorage.Close();
                }
            }
        }

        /// <summary>
        /// Gets the default DM Server's data stored in the default configuration file.
        /// </summary>
        /// <returns></returns>
        private static List<DMsServer> GetDefaultSources()
        {
            List<DMsServer> sources = new List<DMsServer>();

            try
            {
                DMsServer defaultSource = new DMsServer(DefaultConfiguration.DefaultServerId,
                                                        DefaultConfiguration.DefaultServerAddress,
                                                        DefaultConfiguration.DefaultServerProtocol,
                                                        DefaultConfiguration.DefaultServerDescription,
                                                        new DMsServerOAuth2WithJWTAuth(DefaultConfiguration.DefaultServerToken),
                                                        true);
                // The default server is marked non-editable. This keeps it out of
                // GetEditableSources and therefore out of the saved file.
                defaultSource.Editable = false;
                sources.Add(defaultSource);
                return sources;
            }
            catch (Exception e)
            {
                Logger.TORVATRALog.Debug(e.ToString());
            }

            // Null is returned only when building the default entry throws. The success path
            // returns a list with exactly one element.
            return null;
        }

        /// <summary>
        /// Reads the configuration data from a specified file.
        /// </summary>
        /// <param name="path">Path to a configuration file</param>
        /// <exception cref="XmlException">Malformed XML, so the config file cannot be read</exception>
        /// <exception cref="DMsServerFileException">No data on DM Servers</exception>
        /// <exception cref="DMsServerFileException">Empty tag DM Servers present</exception>
        /// <example>
        /// <code lang="xml">
        /// <![CDATA[
        ///   <Sources Version="1.0.0.0">
        ///       <Source>
        ///           <Id>{7E3AD484-16A8-42FB-9AD3-E27A7C230349}</Id>
        ///           <Path>http://storage.example/</Path>
        ///           <Protocol>http</Protocol>
        ///           <Description>Local DM Server</Description>
        ///           <Check>1</Check>
        ///       </Source>
        ///       <Source>
        ///           <Id>{7E3AD484-16A8-42FB-9AD3-E27A7C230350}</Id>
        ///           <Path>http://remote.example/</Path>
        ///           <Protocol>http</Protocol>
        ///           <Description>Remote DM Server</Description>
        ///           <Login>DeviceID</Login>
        ///           <Password>DeviceID</Password>
        ///           <Check>0</Check>
        ///       </Source>
        ///   <Sources>
        /// ]]>
        /// </code></example>
        private static List<DMsServer> Read(string path)
        {
            List<DMsServer> sourceList = new List<DMsServer>();
            StreamReader reader = null;
            bool updateFile = false;

            try
            {
                XmlDocument dataFromFile = new XmlDocument();
                // The plain load is tried first. The file written by Write is encrypted text,
                // which is not well-formed XML, so Load throws and the decrypting branch runs. A
                // plain-XML file in the older format is still read by the first attempt.
                try
                {
                    //if an error is generated at this point, the file is encrypted
                    dataFromFile.Load(path);
                }
                catch (Exception)
                {
                    //today we enter in the "catch" because we will use always encrypted file
                    reader = new StreamReader(path);

                    //decrypte the file
                    string data = Rijndael.Decrypt(reader.ReadToEnd(), Rijndael.EncryptionMethod.AESProvider);
                    // If decryption or this parse fails, the outer catch logs it and the method
                    // returns the sources parsed so far, an empty list at this stage.
                    dataFromFile.LoadXml(data);
                }

                // Exactly one Sources element is required. Zero or several raise
                // DMsServerFileException, which the outer catch logs. The result is an empty list
                // and no error for the caller.
                XmlNodeList listSources = dataFromFile.GetElementsByTagName(XmlConfigNodeType.Sources);
                if (listSources.Count == 1)
                {
                    // No attributes or the Version attribute with no version data,
                    // so update the file after the reading is ended
                    if ((listSources[0].Attributes.Count > 0 && listSources[0].Attributes[XmlConfigNodeType.Version] == null) ||
                        (listSources[0].Attributes.Count == 0))
                    {
                        updateFile = true;
                    }
                }
                else
                {
                    throw new DMsServerFileException("Invalid structure of the file with DMsSources data");
                }

                // The child values are gathered document-wide by tag name and paired by position.
                // Entry i takes the i-th Id, the i-th Path and so on, so every Source is expected
                // to list its elements the same way.
                XmlNodeList listIds = dataFromFile.GetElementsByTagName(XmlConfigNodeType.Id);

                var listPaths = dataFromFile.GetElementsByTagName(XmlConfigNodeType.Path);

                var listProtocol = dataFromFile.GetElementsByTagName(XmlConfigNodeType.Protocol);

                var listDescriptions = dataFromFile.GetElementsByTagName(XmlConfigNodeType.Description);

                var listCheck = dataFromFile.GetElementsByTagName(XmlConfigNodeType.Check);

                var listPasswords = dataFromFile.GetElementsByTagName(XmlConfigNodeType.Password);

                var listLogins = dataFromFile.GetElementsByTagName(XmlConfigNodeType.Login);

                var check = false;
                // The count is bounded by the shortest of the five required lists. With 3 Ids but
                // only 2 Check elements, just 2 servers are read.
                for (int i = 0; (i < listIds.Count) && (i < listPaths.Count) && (i < listProtocol.Count) && (i < listDescriptions.Count) && (i < listCheck.Count); i++)
                {
                    // Some deprecated configuration files may not contain those node types,
                    // so replace them with empty strings
                    var login = i < listLogins.Count ? listLogins[i].InnerText : string.Empty;
                    var password = i < listPasswords.Count ? listPasswords[i].InnerText : string.Empty;                   

                    // Only "1" (after trimming) marks a server as checked, matching what
                    // WriteToXml writes. Any other value means unchecked.
                    check = listCheck[i].InnerText.Trim().Equals("1");
                    DMsServer source = new DMsServer(listIds[i].InnerText.Trim(),
                                                        listPaths[i].InnerText.Trim(),
                                                        listProtocol[i].InnerText.ToLower().Trim(),
                                                        listDescriptions[i].InnerText,
                                                        new DMsServerStdAuth(login, password),
                                                        check);
                    sourceList.Add(source);
                }
            }
            catch (Exception ex)
            {
                Logger.TORVATRALog.Debug(ex.ToString());
            }
            finally
            {
                // Close file stream
                if (null != reader)
                {
                    reader.Close();
                }

                // Data in the file are stored in a deprecated format,
                // so update the file    
                if (updateFile)
                {
                    UpdateSource(sourceList);
                }
            }

            return sourceList;
        }

        /// <summary>
        /// Update DM Server list into file.
        /// </summary>
        /// <param name="sourceList">List of DM Servers.</param>
        private static void UpdateSource(List<DMsServer> sourceList)
        {
            Write(sourceList);
        }
        #endregion
    }
    #endregion

    #region XmlConfigSource
    /// <summary>
    /// Represents the node contents of the XML data configuration file Sources.xml
    /// </summary>
    internal static class XmlConfigNodeType
    {
        #region Fields
        /// <summary>
        ///  Represents the version attribute
        /// </summary>
        private const string mVersion = "Version";
        /// <summary>
        ///  Represents the node Id
        /// </summary>
        private const string mId = "Id";
        /// <summary>
        /// Represents the node Path
        /// </summary>
        private const string mPath = "Path";
        /// <summary>
        ///  Represents the node Check
        /// </summary>
        private const string mCheck = "Check";
        /// <summary>
        /// Represents the node Login
        /// </summary>
        private const string mLogin = "Login";
        /// <summary>
        ///  Represents the node Source
        /// </summary>
        private const string mSource = "Source";
        /// <summary>
        /// Represents the Node Sources
        /// </summary>
        private const string mSources = "Sources";
        /// <summary>
        /// Represent the node protocol
        /// </summary>
        private const string mProtocol = "Protocol";
        /// <summary>
        /// Represents the node Password
        /// </summary>
        private const string mPassword = "Password";
        /// <summary>
        /// Represents the node Description
        /// </summary>
        private const string mDescription = "Description";
        /// <summary>
        /// Represents the node Template
        /// </summary>
        private const string mTemplate = "Template";
        /// <summary>
        /// Represents the node Templates
        /// </summary>
        private const string mTemplates = "Templates";
        /// <summary>
        /// Represents the node Token
        /// </summary>
        private const string mToken = "Token";
        #endregion

        #region Properties
        /// <summary>
        /// Gets the node name Sources.
        /// </summary>
        public static string Sources
        {
            get { return mSources; }
        }

        /// <summary>
        /// Gets the node name Source.
        /// </summary>
        public static string Source
        {
            get { return mSource; }
        }

        /// <summary>
        /// Gets the node name Id.
        /// </summary>
        public static string Id
        {
            get { return mId; }
        }

        /// <summary>
        /// Gets the node name Path.
        /// </summary>
        public static string Path
        {
            get { return mPath; }
        }

        /// <summary>
        ///  Gets the node name Protocol.
        /// </summary>
        public static string Protocol
        {
            get { return mProtocol; }
        }

        /// <summary>
        /// Gets the node name Check.
        /// </summary>
        public static string Check
        {
            get { return mCheck; }
        }

        /// <summary>
        /// Gets the node name Description.
        /// </summary>
        public static string Description
        {
            get { return mDescription; }
        }

        /// <summary>
        /// Gets the node name Login.
        /// </summary>
        public static string Login
        {
            get { return mLogin; }
        }

        /// <summary>
        /// Gets the node name Password.
        /// </summary>
        public static string Password
        {
            get { return mPassword; }
        }

        /// <summary>
        /// Gets the node name Version.
        /// </summary>
        public static string Version
        {
            get { return mVersion; }
        }

        /// <summary>
        /// Gets the node name Template.
        /// </summary>
        public static string Template
        {
            get { return mTemplate; }
        }

        /// <summary>
        /// Gets the node name Templates.
        /// </summary>
        public static string Templates
        {
            get { return mTemplates; }
        }

        /// <summary>
        /// Gets the node name Token.
        /// </summary>
        public static string Token
        {
            get { return mToken; }
        }
        #endregion
    }
    #endregion

    #region DMs Server Data

    /// <summary>
    /// Represents a DM Server which has been "added" by a user
    /// (i.e. which address has been written by a user and then successfully verified
    /// by a certain DM Server protocol, currently only HTTP/HTTPS protocol is supported).<br/>
    /// Specifically it may contain some necessary authentization data excluding access token
    /// which may change dynamically due to timeout reasons.
    /// </summary>
    internal class DMsServer : IEquatable<DMsServer>, IEquatable<SourceData>, IXmlWritable
    {
        #region Constructors
        /// <summary>
        /// Initializes a new instance of the <see cref="DMsServer" /> class.
        /// </summary>
        /// <param name="id">Id of a DM Server (GUID).</param>
        /// <param name="path">Path to a DM Server.</param>
        /// <param name="protocol">Protocol type used for communication with a given DM Server.</param>
        /// <param name="description">Description of a given DM Server.</param>
        /// <param name="authObject">Authentization data.</param>
        /// <param name="check"><c>true</c> if a given DM Server entry is currently active; otherwise, <c>false</c>.</param>
        public DMsServer(string id, string path, string protocol, string description, DMsServerAuthBase authObject, bool check)
        {
            Id = id;
            Path = path;
            Protocol = protocol;
            Description = description;
            AuthObject = authObject;
            Check = check;
            // New servers start as editable. Only GetDefaultSources clears this flag.
            Editable = true;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DMsServer" /> class.
        /// </summary>
        /// <param name="path">Path to a DM Server.</param>
        /// <param name="protocol">Protocol type used for communication with a given DM Server.</param>
        /// <param name="description">Description of a given DM Server.</param>
        /// <param name="authObject">Authentization data.</param>
        /// <param name="check"><c>true</c> if a given DM Server entry is currently active; otherwise, <c>false</c>.</param>
        public DMsServer(string path, string protocol, string description, DMsServerAuthBase authObject, bool check)
            : this(Guid.NewGuid().ToString(), path, protocol, description, authObject, check)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DMsServer" /> class.
        /// </summary>
        /// <param name="path">Path to a DM Server.</param>
        /// <param name="protocol">Protocol type used for communication with a given DM Server..</param>
        /// <param name="description">Description of a given DM Server.</param>
        /// <param name="check"><c>true</c> if a given DM Server entry is currently active; otherwise, <c>false</c>.</param>
        public DMsServer(string path, string protocol, string description, bool check)
            : this(path, protocol, description, null, check)
        {
        }
        #endregion

        #region Properties        
        /// <summary>
        /// Gets the ID of a DM Server.
        /// </summary>
        /// <value>
        /// ID of a DM Server.
        /// </value>
        public string Id { get; private set; }

        /// <summary>
        /// Gets the path to a DM Server.
        /// </summary>
        /// <value>
        /// Path to a DM Server.
        /// </value>
        public string Path { get; private set; }

        /// <summary>
        /// Gets the protocol type to a DM Server.
        /// </summary>
        /// <value>
        /// Protocol type.
        /// </value>
        public string Protocol { get; private set; }

        /// <summary>
        /// Gets or sets authentization object.
        /// </summary>
        /// <value>
        /// Authentization data.
        /// </value>
        public DMsServerAuthBase AuthObject { get; set; }

        /// <summary>
        /// Gets the description entered by a user.
        /// </summary>
        /// <value>
        /// A given DM Server entry description.
        /// </value>
        public string Description { get; private set; }

        /// <summary>
        /// Gets or sets a value indicating whether this <see cref="DMsServer"/> is checked.
        /// </summary>
        /// <value>
        /// <c>true</c>, if this DM Server entry is currently active; <c>false</c>, otherwise.
        /// </value>
        public bool Check { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether this <see cref="DMsServer"/> is editable.
        /// </summary>
        /// <value>
        /// <c>true</c>, if a given DM Server entry is editable; <c>false</c>, otherwise.
        /// </value>
        public bool Editable { get; set; }
        #endregion

        #region Methods

        /// <summary>
        /// Writes a given DM Server data to the file with the individual DM Server items.
        /// </summary>
        /// <param name="writer">XmlWriter object writing to the file with the individual DM Server items.</param>
        /// <exception cref="System.ArgumentNullException">The writer instance is null.</exception>
        public void WriteToXml(XmlWriter writer)
        {
            if (null == writer)
            {
                throw new ArgumentNullException("writer");
            }

            // The element names must stay in step with Read, which looks up each tag by name
            // across the whole document.
            writer.WriteStartElement(XmlConfigNodeType.Source);
            writer.WriteStartElement(XmlConfigNodeType.Id, string.Empty);
            writer.WriteString(Id);
            writer.WriteEndElement();

            writer.WriteStartElement(XmlConfigNodeType.Path, string.Empty);
            writer.WriteString(Path);
            writer.WriteEndElement();

            writer.WriteStartElement(XmlConfigNodeType.Protocol, string.Empty);
            writer.WriteString(Protocol.ToString());
            writer.WriteEndElement();

            writer.WriteStartElement(XmlConfigNodeType.Description, string.Empty);
            writer.WriteString(Description);
            writer.WriteEndElement();

            // Credentials are written only when an authentication object is present. Read then
            // falls back to empty login and password for such an entry.
            if (null != AuthObject)
            {
                AuthObject.WriteToXml(writer);
            }

            // Check is stored as "1" or "0", the only format Read interprets.
            writer.WriteStartElement(XmlConfigNodeType.Check, string.Empty);
            if (Check)
            {
                writer.WriteString("1");
            }
            else
            {
                writer.WriteString("0");
            }

            writer.WriteEndElement();
            writer.WriteEndElement();
        }

        /// <summary>
        /// Compares for equality the values of the fields (members) between two <see cref="DMsServer"/>'s.
        /// </summary>
        /// <param name="other">The one that will be compared with the current instance.</param>
        /// <returns>
        /// <c>true</c> if the specified <see cref="DMsServer"/> is equal to the current <see cref="DMsServer"/>; otherwise, <c>false</c>.
        /// </returns>
        public bool Equals(DMsServer other)
        {
            if (null == other)
                return false;

            // Equality uses path, protocol and description only. Id and credentials are ignored,
            // so a server re-added with a new GUID equals the old one. Path and Description are
            // trimmed, but Protocol is compared exactly.
            bool equalsPath = Path.Trim().Equals(other.Path.Trim());
            bool equalsProtocol = Protocol == other.Protocol;
            bool equalsDescription = Description.Trim().Equals(other.Description.Trim());
                        
            return (equalsPath && equalsProtocol && equalsDescription);
        }

        /// <summary>
        /// Compares for equality the values of the fields (members) between <see cref="DMsServer"/> and a given <see cref="SourceData"/>.
        /// </summary>
        /// <param name="other">The one that will be compared with the current instance.</param>
        /// <returns>
        /// <c>true</c> if the specified <see cref="SourceData"/> is equal to the current <see cref="DMsServer"/>; otherwise, <c>false</c>.
        /// </returns>
        public bool Equals(SourceData other)
        {
            if (ReferenceEquals(null, other))
                return false;

            // A SourceData counts as equal by trimmed Id alone, unlike Equals(DMsServer), which
            // ignores the Id.
            return Id.Trim().Equals(other.Id.Trim());
        }
        #endregion
    }
    #endregion

    /// <summary>
    /// Deals with templates XML config file used by TORVATRA.
    /// </summary>
    internal class DMsTemplatesFile
    {
        #region Fields
        private XmlWriterSettings settings = new XmlWriterSettings();
        private string templatesXmlFilePath = string.Empty;
        #endregion

        #region Constructors
        /// <summary>
        /// Initializes a new instance of the <see cref="DMsTemplatesFile"/> class.
        /// </summary>
        public DMsTemplatesFile()
        {
            // Indentation keeps the plain-XML templates file readable when opened by hand.
            settings.Indent = true;
            // The path is fixed when the object is constructed. A later change to the settings
            // value does not affect this instance.
            templatesXmlFilePath = System.IO.Path.Combine(AppData.UserAppDataProductPath(), DefaultTemplatesFileName);
        }
        #endregion

        #region Properties

        /// <summary>
        /// Gets the default name of the file with the templates' data.
        /// </summary>
        /// <value>
        /// Default templates XML configuration file name.
        /// </value>
        public string DefaultTemplatesFileName
        {
            get { return Settings.Default.TemplatesFileName; }
        }
        #endregion

        #region Methods
        /// <summary>
        /// Reads templates XML config file and populates templatesList.
        /// </summary>
        /// <returns>List of templates read from templates XML file.</returns>
        public List<DMsTemplate> ReadTemplatesXmlFile()
        {
            List<DMsTemplate> templatesList = new List<DMsTemplate>();

            if (System.IO.File.Exists(templatesXmlFilePath))
            {
                XmlDocument templatesXmlDocument = new XmlDocument();
                // This file is stored as plain XML. Unlike the servers file, it is never
                // encrypted, so it is loaded directly.
                templatesXmlDocument.Load(templatesXmlFilePath);

                XmlNodeList templates = templatesXmlDocument.GetElementsByTagName(XmlConfigNodeType.Template);

                string name = string.Empty;
                string physicalName = string.Empty;
                bool active = true;

                for (int i = 0; i < templates.Count; i++)
                {
                    // Each Template element must carry the Name, PhisicalName and Active
                    // attributes. A missing one makes the indexer return null, and the following
                    // Value access throws out of this method.
                    name = templates[i].Attributes[DMsTemplate.NAME_NAME].Value;
                    physicalName = templates[i].Attributes[DMsTemplate.PHYSICAL_NAME_NAME].Value;
                    // Active is written with bool.ToString(), which gives "True" or "False", so
                    // the comparison ignores case. Any other value, such as "1", reads as
                    // inactive.
                    active = templates[i].Attributes[DMsTemplate.ACTIVE_NAME].Value.Equals("true", StringComparison.OrdinalIgnoreCase);

                    DMsTemplate template = new DMsTemplate(name, physicalName, active);
                    templatesList.Add(template);
                }
            }

            return templatesList;
        }

        /// <summary>
        /// Checks if the template with the specified name currently exists.
        /// </summary>
        /// <param name="templatesList">List of templates.</param>
        /// <param name="templateName">Template name entered by the user.</param>
        /// <returns>Information whether the template of the given name currently exists.</returns>
        public bool CheckIfTemplateOfSpecifiedNameCurrentlyExists(List<DMsTemplate> templatesList, string templateName)
        {
            bool templateAlreadyExists = false;
            foreach (DMsTemplate template in templatesList)
            {
                if (template.NameEqualsTo(templateName))
                {
                    templateAlreadyExists = true;
                    break;
                }
            }

            return templateAlreadyExists;
        }

        /// <summary>
        /// Checks if the template with the specified name currently exists, is empty.
        /// </summary>
        /// <param name="templatesList">List of templates.</param>
        /// <param name="templateName">Template name entered by the user.</param>
        /// <returns>Error message (string.empty if no problem).</returns>
        public string CheckTemplateName(List<DMsTemplate> templatesList, string templateName)
        {
            // The second test rejects whitespace-only names such as "   ". Any non-null string
            // passes the first test, but it trims to empty.
            if (String.IsNullOrEmpty(templateName) || String.IsNullOrEmpty(templateName.Trim()))
                return Melrovex.Globalization.LanguageResources.GetString("ThisNameCannotBeEmpty");

            // These are the characters with special meaning in XML markup. The name is stored as
            // an XML attribute value.
            char[] invalidCharacters = "&<>\"'".ToCharArray();
            if (templateName.IndexOfAny(invalidCharacters) > -1)
                return string.Format(CultureInfo.InvariantCulture, "{0} - {1}: {2}", templateName.Replace("&", "&&"),
                    Melrovex.Globalization.LanguageResources.GetString("ThisNameCannotContainAnyOfTheFollowingCharacters"), "&& < > \" '");

            // This check is exact and case-sensitive and does not trim (see NameEqualsTo). "Foo"
            // and "foo " therefore do not count as duplicates here, while Equals would trim them.
            if (CheckIfTemplateOfSpecifiedNameCurrentlyExists(templatesList, templateName))
                return Melrovex.Globalization.LanguageResources.GetString("SpecifiedTemplateAlreadyExists");

            // An empty string means the name passed every check. Callers tell success from an
            // error message this way.
            return string.Empty;
        }

        /// <summary>
        /// Updates templates XML config file.
        /// </summary>
        /// <param name="templateName">Template name entered by the user.</param>
        /// <param name="phisicalName">File name under which a given template is uploaded to DM Server.</param>
        /// <param name="active">Indicates whether a given template is currently active or not (e.g. hidden templates are not take into account when DM Server is synchronized).</param>
        public void UpdateTemplatesXmlFile(string templateName, string phisicalName, bool active)
        {
            List<DMsTemplate> templatesList = ReadTemplatesXmlFile();
            DMsTemplate template = new DMsTemplate(templateName, phisicalName, active);
            // The whole list is read back, the new entry appended and the file rewritten from
            // scratch, so the on-disk order is the order of addition. This method does not check
            // names; a duplicate or empty name goes into the file as given unless the caller ran
            // CheckTemplateName first.
            templatesList.Add(template);

            // CreateText truncates an existing file, so the full list, old entries included, has
            // to be in memory before this point.
            using (StreamWriter templatesXmlFileStreamWriter = System.IO.File.CreateText(templatesXmlFilePath))
            {
                using (XmlWriter templatesXmlFileXmlWriter = XmlWriter.Create(templatesXmlFileStreamWriter, settings))
                {
                    templatesXmlFileXmlWriter.WriteStartElement(XmlConfigNodeType.Templates);
                    foreach (DMsTemplate tmplt in templatesList)
                    {
                        tmplt.WriteToXml(templatesXmlFileXmlWriter);
                    }
                    templatesXmlFileXmlWriter.WriteEndElement();
                    templatesXmlFileXmlWriter.Flush();
                    templatesXmlFileXmlWriter.Close();
                }
            }
        }

        /// <summary>
        /// Updates templates XML config file - alias method created for the sake of compatibility with older TORVATRA versions.
        /// </summary>
        /// <param name="templateName">Template name entered by the user.</param>
        /// <param name="phisicalName">File name under which a given template is uploaded to DM Server.</param>
        public void UpdateTemplatesXmlFile(string templateName, string phisicalName)
        {
            this.UpdateTemplatesXmlFile(templateName, phisicalName, true);
        }
        #endregion
    }
}
