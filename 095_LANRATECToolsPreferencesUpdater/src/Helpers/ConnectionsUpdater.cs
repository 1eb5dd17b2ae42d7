/*
 * Rebuilds three kinds of connection XML files by merging a user's existing file into a template
 * that sits beside the executing assembly, then saving the merged result. Each public Update
 * method checks its paths, removes an old destination file, calls its Merge method and saves the
 * document that method returns. Every Merge method loads the template twice, walks one copy and
 * edits the other, so the output always starts from the template. A connection is a connection
 * element holding parameter children; the GetConnParam and SetConnParam helpers read and write
 * each parameter's name, value and type attributes. FindCorrespondingConnection pairs connections
 * across files by the Name, ProtocolType, DeviceType and PortType parameters, and the Upgrade
 * helpers rewrite chosen parameters for particular type triples before a user connection is copied
 * into the output.
 */
using System;
using System.Linq;
using System.Xml;
using System.IO;
using System.Reflection;


namespace LANRATEC.Tools.PreferencesUpdater.Helpers
{
    /// <summary>
    /// Has only static members and a private constructor. All state is the static template paths
    /// plus the XmlDocument objects that each merge creates locally.
    /// </summary>
    public sealed class ConnectionsUpdater
    {
        #region constant

        /// <summary>
        /// The template paths are resolved once, when the type is initialised, against the folder
        /// of the executing assembly, so the templates must sit next to the binary rather than in
        /// the working directory. A missing template is reported by the IsOrg check at the start of
        /// each Update method.
        /// </summary>
        private static readonly string TemplateDefaultConnectionsFilePath = Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location),
            "studio_dc_template.xml");
        private static readonly string TemplatePredefinedConnectionsFilePath = Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location),
            "studio_pc_template.xml");
        private static readonly string TemplateScanNetworkConnectionsFilePath = Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location),
            "studio_sn_template.xml");

        /// <summary>
        /// GetElementsByTagName matches these element names case-sensitively. GetConnParamAttValue
        /// and SetConnParamAttValue compare the connection and parameter element names without
        /// regard to case.
        /// </summary>
        private const string TagConnection = "connection";
        private const string TagParameter = "parameter";

        /// <summary>
        /// These are the attribute names on a parameter element: AttrName identifies the parameter,
        /// AttrValue holds its value and AttrType holds its type. Lookups through the Attributes
        /// indexer use these exact spellings.
        /// </summary>
        private const string AttrName = "name";
        private const string AttrValue = "value";
        private const string AttrType = "type";

        /// <summary>
        /// These constants are values of a parameter's name attribute, not attribute names.
        /// ConnParamAttrNameValue selects the parameter that carries the connection's display name,
        /// and all of them are compared ignoring case when searched.
        /// </summary>
        private const string ConnParamAttrNameValue = "Name";
        /// <summary>
        /// ProtocolType, DeviceType and PortType together form the type triple that pairs template
        /// and user connections. The Upgrade helpers compare the triple as exact strings such as
        /// "1", "4" and "8".
        /// </summary>
        private const string ConnParamAttrNameProtocolType = "ProtocolType";
        private const string ConnParamAttrNameDeviceType = "DeviceType";
        private const string ConnParamAttrNamePortType = "PortType";
        private const string ConnParamAttrNameResponseTime = "ResponseTime";
        private const string ConnParamAttrNameResetResponse = "ResetResponse";
        private const string ConnParamAttrNameTryCount = "TryCount";
        private const string ConnParamAttrNamePassword = "Password";
        private const string ConnParamAttrNameUsername = "Username";
        private const string ConnParamAttrNameUseFixedIncomingTCPPort = "UseFixedIncomingTCPPort";
        private const string ConnParamAttrNameFixedIncomingPort = "FixedIncomingPort";

        #endregion

        #region constructor

        /// <summary>
        /// Private, so the class is used only through its static methods.
        /// </summary>
        private ConnectionsUpdater()
        { }

        #endregion

        #region public methods

        /// <summary>
        /// Returns true only after the merged document has been saved to destFilePath. Each
        /// validation, deletion, load or save problem is logged through ProgramLog and returns
        /// false. The checks run in this order: template present, source path not blank, source
        /// file exists, destination path not blank.
        /// </summary>
        public static bool UpdateDefaultConnections(string destFilePath, string sourceFilePath)
        {
            if (!IsOrgDefaultConnectionsFilePresent())
            {
                ProgramLog.Error(string.Format("Template default connections xml file not found, path: {0}.", TemplateDefaultConnectionsFilePath));
                return false;
            }

            // Trim makes a path of only whitespace count as empty. The first test keeps Trim from
            // being called on null.
            if (string.IsNullOrEmpty(sourceFilePath) || string.IsNullOrEmpty(sourceFilePath.Trim()))
            {
                ProgramLog.Error("Update source file path is null or empty.");
                return false;
            }

            if (! File.Exists(sourceFilePath))
            {
                ProgramLog.Error(string.Format("Update source file does not exist, path: {0}.", sourceFilePath));
                return false;
            }

            if (string.IsNullOrEmpty(destFilePath) || string.IsNullOrEmpty(destFilePath.Trim()))
            {
                ProgramLog.Error("Destination file path is null or empty.");
                return false;
            }

            // Deletes an existing destination before merging. The exception is a destination that
            // names the same file as the source, compared as upper-cased text, because the merge
            // still has to read the source.
            if (File.Exists(destFilePath) && !destFilePath.ToUpper().Equals(sourceFilePath.ToUpper()))
            {
                try
                {
                    File.Delete(destFilePath);
                }
                catch (Exception ex)
                {
                    ProgramLog.Error(string.Format("Unable to delete destination file. Reason: {0} Exception type: {1}.", ex.Message, ex.GetType().ToString()));
                    return false;
                }
            }

            ProgramLog.Log("Starting default connections xml files merge process.");
            ProgramLog.Log(string.Format("Old default connections file: {0}.", sourceFilePath));
            ProgramLog.Log(string.Format("Template default connections file: {0}.", TemplateDefaultConnectionsFilePath));
            // The merge reads both the source and the template. It returns null only when one of
            // them fails to load, which the check below turns into false.
            XmlDocument newConnsDoc = MergeDefaultConnections(sourceFilePath);
            ProgramLog.Log("UpdateDefaultConnections: Default connections xml files merge process finished.");

            if (newConnsDoc == null)
            {
                ProgramLog.Error("Problems during xml files merge process. Output is null.");
                return false;
            }

            ProgramLog.Log(string.Format("Saving merged default connections xml, path: {0}.", destFilePath));
            try
            {
                // Save overwrites the target. When the destination equals the source, the user's
                // original file is replaced by the merged result.
                newConnsDoc.Save(destFilePath);
            }
            catch (Exception ex)
            {
                ProgramLog.Error(string.Format("Unable to save merged default connections. Reason: {0}, exception type: {1}.", ex.Message, ex.GetType().ToString()));
                return false;
            }

            return true;
        }

        /// <summary>
        /// Uses the same validation, deletion and save sequence as UpdateDefaultConnections, but
        /// merges through MergePredefinedConnections. That merge keeps user connections that are
        /// absent from the template instead of leaving them out.
        /// </summary>
        public static bool UpdatePredefinedConnections(string destFilePath, string sourceFilePath)
        {
            if (!IsOrgPredefinedConnectionsFilePresent())
            {
                ProgramLog.Error(string.Format("Template predefined connections xml file not found, path: {0}.", TemplatePredefinedConnectionsFilePath));
                return false;
            }

            if (string.IsNullOrEmpty(sourceFilePath) || string.IsNullOrEmpty(sourceFilePath.Trim()))
            {
                ProgramLog.Error("Update source file path is null or empty.");
                return false;
            }

            if (!File.Exists(sourceFilePath))
            {
                ProgramLog.Error(string.Format("Update source file does not exist, path: {0}.", sourceFilePath));
                return false;
            }

            if (string.IsNullOrEmpty(destFilePath) || string.IsNullOrEmpty(destFilePath.Trim()))
            {
                ProgramLog.Error("Destination file path is null or empty.");
                return false;
            }

            // As in the default case, the source survives when destination and source differ only
            // in letter case.
            if (File.Exists(destFilePath) && !destFilePath.ToUpper().Equals(sourceFilePath.ToUpper()))
            {
                try
                {
                    File.Delete(destFilePath);
                }
                catch (Exception ex)
                {
                    ProgramLog.Error(string.Format("Unable to delete destination file. Reason: {0} Exception type: {1}.", ex.Message, ex.GetType().ToString()));
                    return false;
                }
            }

            ProgramLog.Log("Starting predefined connections xml files merge process.");
            ProgramLog.Log(string.Format("Old predefined connections file: {0}.", sourceFilePath));
            ProgramLog.Log(string.Format("Template predefined connections file: {0}.", TemplatePredefinedConnectionsFilePath));
            XmlDocument newConnsDoc = MergePredefinedConnections(sourceFilePath);
            ProgramLog.Log("Predefined connections xml files merge process finished.");

            if (newConnsDoc == null)
            {
                ProgramLog.Error("Problems during predefined connections xml files merge process.");
                return false;
            }

            ProgramLog.Log(string.Format("Saving merged predefined connections xml, path: {0}.", destFilePath));
            try
            {
                newConnsDoc.Save(destFilePath);
            }
            catch (Exception ex)
            {
                ProgramLog.Error(string.Format("Unable to save merged predefined connections. Reason: {0}, exception type: {1}.", ex.Message, ex.GetType().ToString()));
                return false;
            }

            return true;
        }

        /// <summary>
        /// Repeats the same sequence for the scan network file, checking the scan network template
        /// and delegating to MergeScanNetworkConnections.
        /// </summary>
        public static bool UpdateScanNetworkConnections(string destFilePath, string sourceFilePath)
        {
            if (!IsOrgScanNetworkConnectionsFilePresent())
            {
                ProgramLog.Error(string.Format("Template scan network connections xml file not found, path: {0}.", TemplateScanNetworkConnectionsFilePath));
                return false;
            }

            if (string.IsNullOrEmpty(sourceFilePath) || string.IsNullOrEmpty(sourceFilePath.Trim()))
            {
                ProgramLog.Error("Update source file path is null or empty.");
                return false;
            }

            if (!File.Exists(sourceFilePath))
            {
                ProgramLog.Error(string.Format("Update source file does not exist, path: {0}.", sourceFilePath));
                return false;
            }

            if (string.IsNullOrEmpty(destFilePath) || string.IsNullOrEmpty(destFilePath.Trim()))
            {
                ProgramLog.Error("Destination file path is null or empty.");
                return false;
            }

            if (File.Exists(destFilePath) && !destFilePath.ToUpper().Equals(sourceFilePath.ToUpper()))
            {
                try
                {
                    File.Delete(destFilePath);
                }
                catch (Exception ex)
                {
                    ProgramLog.Error(string.Format("Unable to delete destination file. Reason: {0} Exception type: {1}.", ex.Message, ex.GetType().ToString()));
                    return false;
                }
            }

            ProgramLog.Log("Starting scan network connections xml files merge process.");
            ProgramLog.Log(string.Format("Old default connections file: {0}.", sourceFilePath));
            ProgramLog.Log(string.Format("Template default connections file: {0}.", TemplateDefaultConnectionsFilePath));
            XmlDocument newConnsDoc = MergeScanNetworkConnections(sourceFilePath);
            ProgramLog.Log("UpdateDefaultConnections: Scan network connections xml files merge process finished.");

            if (newConnsDoc == null)
            {
                ProgramLog.Error("Problems during xml files merge process. Output is null.");
                return false;
            }

            ProgramLog.Log(string.Format("Saving merged scan network connections xml, path: {0}.", destFilePath));
            try
            {
                newConnsDoc.Save(destFilePath);
            }
            catch (Exception ex)
            {
                ProgramLog.Error(string.Format("Unable to save merged scan network connections. Reason: {0}, exception type: {1}.", ex.Message, ex.GetType().ToString()));
                return false;
            }

            return true;

        }

        #endregion public methods

        #region private methods

        /// <summary>
        /// Matches on the Name parameter alone. The three type criteria are passed as null, so they
        /// act as wildcards.
        /// </summary>
        private static XmlNode FindCorrespondingConnection(XmlNodeList conns, string name)
        {
            return FindCorrespondingConnection(conns, name, null, null, null);
        }


        /// <summary>
        /// Matches on the type triple alone and ignores the connection name.
        /// </summary>
        private static XmlNode FindCorrespondingConnection(XmlNodeList conns, string protocolTypeValue,string deviceTypeValue, string portTypeValue)
        {
            return FindCorrespondingConnection(conns, null, protocolTypeValue, deviceTypeValue, portTypeValue);
        }

        /// <summary>
        /// A null or empty criterion is a wildcard. Every non-empty criterion must equal the
        /// connection's parameter value ignoring case, and a connection that lacks the parameter
        /// never matches. Returns the first match in list order, or null when the list is null,
        /// nothing matches or every criterion is empty. For example, criteria (null, "1", "4", "8")
        /// return the first connection whose ProtocolType, DeviceType and PortType values are 1, 4
        /// and 8, whatever its name.
        /// </summary>
        private static XmlNode FindCorrespondingConnection(XmlNodeList conns, string name, string protocolTypeValue,string deviceTypeValue, string portTypeValue)
        {
            bool isNoProtocolType = string.IsNullOrEmpty(protocolTypeValue);
            bool isNoDeviceType = string.IsNullOrEmpty(deviceTypeValue);
            bool isNoPortType = string.IsNullOrEmpty(portTypeValue);
            bool isNoName = string.IsNullOrEmpty(name);

            // Without this guard, all-empty criteria would match the first connection in the list.
            if ((conns == null) || (isNoProtocolType && isNoDeviceType && isNoPortType && isNoName))
                return null;

            foreach (XmlNode conn in conns)
            {
                bool isProtocolTypeMatch = false;
                bool isDeviceTypeMatch = false;
                bool isPortTypeMatch = false;
                bool isNameMatch = false;

                // && binds tighter than ||, so each test reads: no criterion given, or a value is
                // present and equals it.
                if (isNoProtocolType || (GetConnParamValue(conn, ConnParamAttrNameProtocolType) != null) &&
                        (GetConnParamValue(conn, ConnParamAttrNameProtocolType).Equals(protocolTypeValue, StringComparison.InvariantCultureIgnoreCase)))
                {
                    isProtocolTypeMatch = true;
                }

                if (isNoDeviceType || (GetConnParamValue(conn, ConnParamAttrNameDeviceType) != null) &&
                        (GetConnParamValue(conn, ConnParamAttrNameDeviceType).Equals(deviceTypeValue, StringComparison.InvariantCultureIgnoreCase)))
                {
                    isDeviceTypeMatch = true;
                }

                if (isNoPortType || (GetConnParamValue(conn, ConnParamAttrNamePortType) != null) &&
                        (GetConnParamValue(conn, ConnParamAttrNamePortType).Equals(portTypeValue, StringComparison.InvariantCultureIgnoreCase)))
                {
                    isPortTypeMatch = true;
                }

                if (isNoName || (GetConnParamValue(conn, ConnParamAttrNameValue) != null) &&
                        (GetConnParamValue(conn, ConnParamAttrNameValue).Equals(name, StringComparison.InvariantCultureIgnoreCase)))
                {
                    isNameMatch = true;
                }

                if (isProtocolTypeMatch && isDeviceTypeMatch && isPortTypeMatch && isNameMatch)
                {
                    // found
                    return conn;
                }
            }

            // not found
            return null;
        }

        /// <summary>
        /// Returns the attName attribute of the first direct child parameter whose name attribute
        /// equals paramName ignoring case. Returns null when conn is null or not a connection
        /// element, an argument is empty, no such parameter exists, or that parameter lacks the
        /// attribute. Callers therefore cannot tell a missing parameter from a missing attribute.
        /// </summary>
        private static string GetConnParamAttValue(XmlNode conn, string paramName, string attName)
        {
            if ((conn == null) || (!conn.Name.Equals(TagConnection, StringComparison.InvariantCultureIgnoreCase)) || string.IsNullOrEmpty(paramName) || string.IsNullOrEmpty(attName))
                return null;

            XmlNodeList connParams = conn.ChildNodes;
            foreach (XmlNode connParam in connParams)
            {
                if (connParam.Name.Equals(TagParameter, StringComparison.InvariantCultureIgnoreCase))
                {
                    // Parameters without a name attribute are skipped. The search stops at the
                    // first match, so a parameter name that appears twice only ever yields its
                    // first occurrence.
                    if ((connParam.Attributes[AttrName] != null) &&
                        connParam.Attributes[AttrName].Value.Equals(paramName, StringComparison.InvariantCultureIgnoreCase))
                    {
                        // found
                        return connParam.Attributes[attName] == null ? null : connParam.Attributes[attName].Value;
                    }
                }
            }

            // not found
            return null;
        }

        /// <summary>
        /// Writes newValue into an existing attribute of the first matching parameter. It never
        /// creates a parameter or an attribute, and it does nothing when newValue is null or empty,
        /// so this method cannot clear a value.
        /// </summary>
        private static void SetConnParamAttValue(XmlNode conn, string paramName, string attName, string newValue)
        {
            if ((conn == null) || (!conn.Name.Equals(TagConnection, StringComparison.InvariantCultureIgnoreCase)) || string.IsNullOrEmpty(paramName) || string.IsNullOrEmpty(attName) || string.IsNullOrEmpty(newValue))
                return;

            XmlNodeList connParams = conn.ChildNodes;
            foreach (XmlNode connParam in connParams)
            {
                if (connParam.Name.Equals(TagParameter, StringComparison.InvariantCultureIgnoreCase))
                {
                    if ((connParam.Attributes[AttrName] != null) &&
                        connParam.Attributes[AttrName].Value.Equals(paramName, StringComparison.InvariantCultureIgnoreCase))
                    {
                        // found
                        if (connParam.Attributes[attName] != null)
                            connParam.Attributes[attName].Value = newValue;
                        // Stops at the first matching parameter, even when that parameter had no
                        // attName attribute to update.
                        return;
                    }
                }
            }

            return;
        }

        /// <summary>
        /// Reads the value attribute, which is what the matching and upgrade logic compares.
        /// </summary>
        private static string GetConnParamValue(XmlNode conn, string paramName)
        {
            return GetConnParamAttValue(conn, paramName, AttrValue);
        }

        private static void SetConnParamValue(XmlNode conn, string paramName, string newValue)
        {
            SetConnParamAttValue(conn, paramName, AttrValue, newValue);
        }

        /// <summary>
        /// Reads the type attribute rather than the value.
        /// </summary>
        private static string GetConnParamType(XmlNode conn, string paramName)
        {
            return GetConnParamAttValue(conn, paramName, AttrType);
        }

        /// <summary>
        /// Used by UpgradePassword and UpgradeFixedIncomingTCPPort to rewrite a parameter's type
        /// attribute while leaving its value untouched.
        /// </summary>
        private static void SetConnParamType(XmlNode conn, string paramName, string newTypeValue)
        {
            SetConnParamAttValue(conn, paramName, AttrType, newTypeValue);
        }

        /// <summary>
        /// Creates the element through conn's OwnerDocument, because a node can only be appended
        /// within the document that created it, and adds it after the existing children. This
        /// method does not check for an existing parameter of the same name; UpgradeUsername checks
        /// before calling.
        /// </summary>
        private static void InsertConnParam(XmlNode conn, string paramName, string paramValue, string paramType)
        {
            XmlElement newParam = conn.OwnerDocument.CreateElement(TagParameter);
            newParam.SetAttribute(AttrName, paramName);
            newParam.SetAttribute(AttrValue, paramValue);
            newParam.SetAttribute(AttrType, paramType);
            conn.AppendChild(newParam);
        }

        /// <summary>
        /// Maps a current connection name to the older spelling it replaced, comparing on the
        /// upper-cased input. Any name not listed comes back unchanged, and a null argument throws
        /// because ToUpper is called on it. Callers compare the result with the input to learn
        /// whether a legacy form exists at all.
        /// </summary>
        private static string GetLegacyConnName(string currName)
        {
            switch (currName.ToUpper())
            {
                case "COURIER PX20":
                    return "Courier Px2";
                case "COURIER PX40 FRONT":
                    return "Courier Px4 Front";
                case "COURIER PX40 REAR SERIAL":
                    return "Courier Px4 Rear Serial";
                case "COURIER PX40 REAR ETHERNET":
                    return "Courier Px4 Rear Ethernet";
                case "COURIER PX40 ETHERNET":
                    return "Courier Px4 Ethernet";
                case "IEC103 PX30 SERIAL":
                    return "IEC103 Px3 Serial";
                case "IEC103 PX30 S30 / PZSE":
                    return "IEC103 Px3 S30 / PZSE";
                case "IEC103 PX30 VIA MODEM":
                    return "IEC103 Px3 via modem";
                case "IEC103 PX30 ETHERNET":
                    return "IEC103 Px3 Ethernet";
                case "MODBUS PX20 FRONT":
                    return "Modbus Px2 Front";
                case "MODBUS PX20 REAR":
                    return "Modbus Px2 Rear";
                case "MODBUS PX10/V11X FRONT USB":
                    return "Modbus Px10 Front Usb";
                case "MODBUS PX10/V11X REAR SERIAL":
                    return "Modbus Px10 Rear Serial";
                default:
                    return currName;
            }
        }

        /// <summary>
        /// Builds the merged default connections document. The user's file loads into
        /// toUpgradeDefaultConnectionsDoc, and the template loads twice: oldDefaultConnectionsDoc
        /// is only walked, while newDefaultConnectionsDoc is edited and returned.
        /// GetElementsByTagName returns a live list, so walking a copy that the loop never edits
        /// keeps the iteration stable while nodes are replaced in the output.
        /// </summary>
        private static XmlDocument MergeDefaultConnections(string toUpgradeDefaultConnectionsFilePath)
        {
            XmlDocument toUpgradeDefaultConnectionsDoc = new XmlDocument();
            XmlDocument oldDefaultConnectionsDoc = new XmlDocument();
            XmlDocument newDefaultConnectionsDoc = new XmlDocument();

            try
            {
                // Clearing the resolver stops this load from fetching any external DTD or entity
                // that the user's file refers to.
                toUpgradeDefaultConnectionsDoc.XmlResolver = null;
                toUpgradeDefaultConnectionsDoc.Load(toUpgradeDefaultConnectionsFilePath);
            }
            catch (Exception ex)
            {
                ProgramLog.Error(string.Format("Unable to load default connections from xml file: {0}, reason: {1}, exception type: {2}.", toUpgradeDefaultConnectionsFilePath, ex.Message, ex.GetType().ToString()));
                return null;
            }


            try
            {
                oldDefaultConnectionsDoc.Load(TemplateDefaultConnectionsFilePath);
                newDefaultConnectionsDoc.Load(TemplateDefaultConnectionsFilePath);
            }
            catch (Exception ex)
            {
                ProgramLog.Error(string.Format("Unable to load default connections from xml file: {0}, reason: {1}, exception type: {2}.", TemplateDefaultConnectionsFilePath, ex.Message, ex.GetType().ToString()));
                return null;
            }

            // Only user connections matched to a template entry reach the output, so user
            // connections with no template counterpart are left out. Template entries with no user
            // match keep their template values.
            XmlNodeList toUpgradeConns = toUpgradeDefaultConnectionsDoc.GetElementsByTagName(TagConnection);
            XmlNodeList oldConns = oldDefaultConnectionsDoc.GetElementsByTagName(TagConnection);

            // Update some parameters of older connections
            foreach (XmlNode oldConn in oldConns)
            {
                string oldConnName = GetConnParamValue(oldConn, ConnParamAttrNameValue);
                string oldConnProtType = GetConnParamValue(oldConn, ConnParamAttrNameProtocolType);
                string oldConnDevType = GetConnParamValue(oldConn, ConnParamAttrNameDeviceType);
                string oldConnPortType = GetConnParamValue(oldConn, ConnParamAttrNamePortType);

                // Template entries lacking any of the three type values are skipped and stay as
                // they are in the template.
                if (!string.IsNullOrEmpty(oldConnProtType) &&
                    !string.IsNullOrEmpty(oldConnDevType) &&
                    !string.IsNullOrEmpty(oldConnPortType))
                {
                    // Pairs by type triple only and takes the first user connection of that type;
                    // names are not compared.
                    XmlNode toUpgradeConn = FindCorrespondingConnection(toUpgradeConns, oldConnProtType, oldConnDevType, oldConnPortType);

                    if (toUpgradeConn != null)
                    {
                        // Weird IEC-103 Modem connection type.
                        // Upgrading this connection's type will cause all shared connection settings to be deleted due
                        // to how studio detects duplicate shared settings.
                        string toUpgradeConnName = GetConnParamValue(toUpgradeConn, ConnParamAttrNameValue);
                        // Skips the upgrade and replacement only when the triple is 3, 3, 5 and
                        // the user's connection carries one of the two modem names, so that entry
                        // stays as in the template. A null user name fails both name tests, so the
                        // upgrade goes ahead.
                        if (!oldConnProtType.Equals("3") || !oldConnDevType.Equals("3") || !oldConnPortType.Equals("5") ||
                            (!"IEC103 PX30 VIA MODEM".Equals(toUpgradeConnName, StringComparison.InvariantCultureIgnoreCase) &&
                            !"IEC103 PX3 VIA MODEM".Equals(toUpgradeConnName, StringComparison.InvariantCultureIgnoreCase)))
                        {
                            // The upgrades edit the user's node in memory before it is copied.
                            // This method does not rewrite the user's file on disk.
                            UpgradeResponseTime(toUpgradeConn);
                            UpgradeResetResponse(toUpgradeConn);
                            UpgradeTryCount(toUpgradeConn);
                            UpgradePassword(toUpgradeConn);
                            UpgradeUsername(toUpgradeConn);
                            UpgradeFixedIncomingTCPPort(toUpgradeConn);

                            // Restores the current template name when the template name has a
                            // legacy form and the user's connection still carries that form. For
                            // example, if GetLegacyConnName maps template name N to L and L
                            // differs from N, a user connection named L is renamed N. A name with
                            // no legacy form maps to itself and is left alone.
                            if (!oldConnName.Equals(GetLegacyConnName(oldConnName), StringComparison.InvariantCultureIgnoreCase) && toUpgradeConnName.Equals(GetLegacyConnName(oldConnName), StringComparison.InvariantCultureIgnoreCase))
                                SetConnParamValue(toUpgradeConn, ConnParamAttrNameValue, oldConnName);

                            // Looks up the matching entry in the output again by the same triple
                            // on every pass, then swaps in an imported deep copy, because a node
                            // from another document cannot be inserted directly.
                            XmlNodeList temp = newDefaultConnectionsDoc.GetElementsByTagName(TagConnection);
                            XmlNode newConn = FindCorrespondingConnection(temp, oldConnProtType, oldConnDevType, oldConnPortType);
                            newConn.ParentNode.ReplaceChild(newDefaultConnectionsDoc.ImportNode(toUpgradeConn, true), newConn);
                        }
                    }
                }
            }

            return newDefaultConnectionsDoc;
        }


        /// <summary>
        /// Each Upgrade helper expects the three type values to be present. The merges only pass
        /// connections already matched on all three, so the Equals calls have non-null targets. For
        /// the Modbus triples 1-4-8 and 1-9-8, ResponseTime becomes 20000 when it is 2000 or empty.
        /// </summary>
        private static void UpgradeResponseTime(XmlNode toUpgradeConn)
        {
            string protType = GetConnParamValue(toUpgradeConn, ConnParamAttrNameProtocolType);
            string devType = GetConnParamValue(toUpgradeConn, ConnParamAttrNameDeviceType);
            string portType = GetConnParamValue(toUpgradeConn, ConnParamAttrNamePortType);

            if (((protType.Equals("1") && devType.Equals("4") && portType.Equals("8")) ||        //MODBUS PX30(V11X, V12x, VIGI) serial
                 (protType.Equals("1") && devType.Equals("9") && portType.Equals("8"))))         //MODBUS PX30(V11X, V12x, VIGI) (S30/PZSE) serial
            {
                string val = GetConnParamValue(toUpgradeConn, ConnParamAttrNameResponseTime);
                // An empty attribute is rewritten to 20000. A missing parameter also reads as null
                // but stays missing, because SetConnParamValue never creates one. Any other value,
                // such as 5000, is kept.
                if (string.IsNullOrEmpty(val) || val.Equals("2000"))
                {
                    SetConnParamValue(toUpgradeConn, ConnParamAttrNameResponseTime, "20000");
                }
            }
        }


        /// <summary>
        /// For triples 1-4-7, 1-4-8 and 1-0-8, a ResetResponse of 100 or empty becomes 10000. Other
        /// values are kept, and a missing parameter stays missing.
        /// </summary>
        private static void UpgradeResetResponse(XmlNode toUpgradeConn)
        {
            string protType = GetConnParamValue(toUpgradeConn, ConnParamAttrNameProtocolType);
            string devType = GetConnParamValue(toUpgradeConn, ConnParamAttrNameDeviceType);
            string portType = GetConnParamValue(toUpgradeConn, ConnParamAttrNamePortType);
            if (((protType.Equals("1") && devType.Equals("4") && portType.Equals("7")) ||        // MODBUS PX10/V11X front USB
               (protType.Equals("1") && devType.Equals("4") && portType.Equals("8")) ||         //MODBUS PX30(V11X, V12x, VIGI) serial
               (protType.Equals("1") && devType.Equals("0") && portType.Equals("8"))))          //MODBUS IEC-61850 (V13x) via modem
            {
                string val = GetConnParamValue(toUpgradeConn, ConnParamAttrNameResetResponse);
                if (string.IsNullOrEmpty(val) || val.Equals("100"))
                {
                    SetConnParamValue(toUpgradeConn, ConnParamAttrNameResetResponse, "10000");
                }
            }
        }


        /// <summary>
        /// Uses the same three triples as UpgradeResetResponse. A TryCount of 2 or empty becomes 4,
        /// and any other count is kept.
        /// </summary>
        private static void UpgradeTryCount(XmlNode toUpgradeConn)
        {
            string protType = GetConnParamValue(toUpgradeConn, ConnParamAttrNameProtocolType);
            string devType = GetConnParamValue(toUpgradeConn, ConnParamAttrNameDeviceType);
            string portType = GetConnParamValue(toUpgradeConn, ConnParamAttrNamePortType);
            if (((protType.Equals("1") && devType.Equals("4") && portType.Equals("7")) ||        // MODBUS PX10/V11X front USB
               (protType.Equals("1") && devType.Equals("4") && portType.Equals("8")) ||         //MODBUS PX30(V11X, V12x, VIGI) serial
               (protType.Equals("1") && devType.Equals("0") && portType.Equals("8"))))          //MODBUS IEC-61850 (V13x) via modem
            {
                string val = GetConnParamValue(toUpgradeConn, ConnParamAttrNameTryCount);
                if (string.IsNullOrEmpty(val) || val.Equals("2"))
                {
                    SetConnParamValue(toUpgradeConn, ConnParamAttrNameTryCount, "4");
                }
            }
        }

        /// <summary>
        /// Applies two independent rules. For triples 2-1-9 and 2-1-2, a Password value of 00000 or
        /// empty becomes 0000. For the four IEC 103 triples checked below, the Password type
        /// attribute is set to 0 whatever it held, and the value is left alone.
        /// </summary>
        private static void UpgradePassword(XmlNode toUpgradeConn)
        {
            string protType = GetConnParamValue(toUpgradeConn, ConnParamAttrNameProtocolType);
            string devType = GetConnParamValue(toUpgradeConn, ConnParamAttrNameDeviceType);
            string portType = GetConnParamValue(toUpgradeConn, ConnParamAttrNamePortType);
            if (((protType.Equals("2") && devType.Equals("1") && portType.Equals("9")) ||        // COURIER PX40 rear ethernet
                 (protType.Equals("2") && devType.Equals("1") && portType.Equals("2"))))         // COURIER PX40 rear modem
            {
                string val = GetConnParamValue(toUpgradeConn, ConnParamAttrNamePassword);
                if (string.IsNullOrEmpty(val) || val.Equals("00000"))
                {
                    SetConnParamValue(toUpgradeConn, ConnParamAttrNamePassword, "0000");
                }
            }

            if (((protType.Equals("3") && devType.Equals("0") && portType.Equals("4")) ||        // IEC103 Px3 USB
                (protType.Equals("3") && devType.Equals("3") && portType.Equals("4")) ||         // IEC103 Py5X USB
                (protType.Equals("3") && devType.Equals("0") && portType.Equals("8")) ||         // IEC103 Px3 ETHERNET
                (protType.Equals("3") && devType.Equals("3") && portType.Equals("8"))))         // IEC103 Py5X ETHERNET
            {
                SetConnParamType(toUpgradeConn, ConnParamAttrNamePassword, "0");
            }
        }

        /// <summary>
        /// Adds a Username parameter with an empty value and type 0 when none can be read. Unlike
        /// the other upgrades it applies to every connection type. It inserts rather than edits
        /// because SetConnParamValue can neither create a parameter nor write an empty value.
        /// </summary>
        private static void UpgradeUsername(XmlNode toUpgradeConn)
        {
            string val = GetConnParamValue(toUpgradeConn, ConnParamAttrNameUsername);
            if (val == null)
            {
                InsertConnParam(toUpgradeConn, ConnParamAttrNameUsername, "", "0");
            }
        }

        /// <summary>
        /// For triples 3-3-8 and 3-0-8, sets the type attribute, not the value, of both
        /// UseFixedIncomingTCPPort and FixedIncomingPort to 21. Either call does nothing when that
        /// parameter or its type attribute is missing.
        /// </summary>
        private static void UpgradeFixedIncomingTCPPort(XmlNode toUpgradeConn)
        {
            string protType = GetConnParamValue(toUpgradeConn, ConnParamAttrNameProtocolType);
            string devType = GetConnParamValue(toUpgradeConn, ConnParamAttrNameDeviceType);
            string portType = GetConnParamValue(toUpgradeConn, ConnParamAttrNamePortType);
            if (((protType.Equals("3") && devType.Equals("3") && portType.Equals("8")) ||        // IEC103 Py5X ETHERNET
                (protType.Equals("3") && devType.Equals("0") && portType.Equals("8"))))         // IEC103 Px3 ETHERNET
            {
                SetConnParamType(toUpgradeConn, ConnParamAttrNameUseFixedIncomingTCPPort, "21");
                SetConnParamType(toUpgradeConn, ConnParamAttrNameFixedIncomingPort, "21");
            }
        }

        /// <summary>
        /// Builds the merged predefined connections document in two passes. Unlike the default
        /// merge, pairing needs both the name and the type triple, user connections unknown to the
        /// template are appended, and only the password, username and fixed port upgrades run.
        /// newPredefinedConnectionsDoc1 is walked and newPredefinedConnectionsDoc2 is edited and
        /// returned, for the same live-list reason as in MergeDefaultConnections.
        /// </summary>
        private static XmlDocument MergePredefinedConnections(string oldPredefinedConnectionsFilePath)
        {
            XmlDocument oldPredefinedConnectionsDoc = new XmlDocument();
            XmlDocument newPredefinedConnectionsDoc1 = new XmlDocument();
            XmlDocument newPredefinedConnectionsDoc2 = new XmlDocument();

            try
            {
                oldPredefinedConnectionsDoc.XmlResolver = null;
                oldPredefinedConnectionsDoc.Load(oldPredefinedConnectionsFilePath);
            }
            catch (Exception ex)
            {
                ProgramLog.Error(string.Format("MergePredefinedConnections: Unable to load predefined connections from xml file: {0}, reason: {1}, exception type: {2}.", oldPredefinedConnectionsFilePath, ex.Message, ex.GetType().ToString()));
                return null;
            }

            try
            {
                newPredefinedConnectionsDoc1.Load(TemplatePredefinedConnectionsFilePath);
                newPredefinedConnectionsDoc2.Load(TemplatePredefinedConnectionsFilePath);
            }
            catch (Exception ex)
            {
                ProgramLog.Error(string.Format("MergePredefinedConnections: Unable to load predefined connections from xml file: {0}, reason: {1}, exception type: {2}.", TemplatePredefinedConnectionsFilePath, ex.Message, ex.GetType().ToString()));
                return null;
            }

            XmlNodeList oldConns = oldPredefinedConnectionsDoc.GetElementsByTagName(TagConnection);
            XmlNodeList newConns1 = newPredefinedConnectionsDoc1.GetElementsByTagName(TagConnection);

            /* Update some parameters of older installed connections */
            foreach (XmlNode newConn1 in newConns1)
            {
                string newConnName = GetConnParamValue(newConn1, ConnParamAttrNameValue);
                string newConnProtType = GetConnParamValue(newConn1, ConnParamAttrNameProtocolType);
                string newConnDevType = GetConnParamValue(newConn1, ConnParamAttrNameDeviceType);
                string newConnPortType = GetConnParamValue(newConn1, ConnParamAttrNamePortType);

                // Only template entries with a name and all three type values take part in the
                // first pass.
                if (!string.IsNullOrEmpty(newConnName) &&
                    !string.IsNullOrEmpty(newConnProtType) &&
                    !string.IsNullOrEmpty(newConnDevType) &&
                    !string.IsNullOrEmpty(newConnPortType))
                {
                    // Exact pairing: the user's connection must have the same name and triple,
                    // ignoring case.
                    XmlNode oldConn = FindCorrespondingConnection(oldConns, newConnName, newConnProtType, newConnDevType, newConnPortType);

                    if (oldConn != null)
                    {
                        // Same connection with old name exists
                        XmlNodeList temp = newPredefinedConnectionsDoc2.GetElementsByTagName(TagConnection);
                        // This lookup succeeds because the output began as the same template, and
                        // each earlier replacement kept the name and triple it was found by.
                        XmlNode newConn2 = FindCorrespondingConnection(temp, newConnName, newConnProtType, newConnDevType, newConnPortType);

                        // The upgrades edit the node inside oldPredefinedConnectionsDoc, and the
                        // upgraded node then replaces the template entry as a deep imported copy.
                        UpgradePassword(oldConn);
                        UpgradeUsername(oldConn);
                        UpgradeFixedIncomingTCPPort(oldConn);
                        newConn2.ParentNode.ReplaceChild(newPredefinedConnectionsDoc2.ImportNode(oldConn, true), newConn2);
                    }
                    else if (oldConn == null)
                    {
                        //Legacy name with same type exists (e.g. PX30 Serial)
                        string legacyConnName = GetLegacyConnName(newConnName);

                        // Falls back to the legacy spelling of the template name with the same
                        // triple. When GetLegacyConnName has no mapping, the legacy name equals
                        // the template name, so this repeats the failed lookup and returns null.
                        XmlNode oldLegacyConn = FindCorrespondingConnection(oldConns, legacyConnName, newConnProtType, newConnDevType, newConnPortType);
                        if (oldLegacyConn != null)
                        {
                            // Renames the user's node to the template name before copying. Because
                            // this edits oldPredefinedConnectionsDoc, the second pass finds that
                            // name with matching types already in the output and does not append
                            // it again.
                            SetConnParamValue(oldLegacyConn, ConnParamAttrNameValue, newConnName);
                            UpgradePassword(oldLegacyConn);
                            UpgradeUsername(oldLegacyConn);
                            UpgradeFixedIncomingTCPPort(oldLegacyConn);

                            XmlNodeList temp = newPredefinedConnectionsDoc2.GetElementsByTagName(TagConnection);
                            XmlNode newConn2 = FindCorrespondingConnection(temp, newConnName, newConnProtType, newConnDevType, newConnPortType);
                            newConn2.ParentNode.ReplaceChild(newPredefinedConnectionsDoc2.ImportNode(oldLegacyConn, true), newConn2);
                        }
                    }
                } 
            }

            /* Install new entries of older installed connections */
            foreach (XmlNode oldConn in oldConns)
            {
                // The second pass checks every named user connection against the output by name
                // only. When a same-named output entry also has the same triple, nothing is
                // appended, so whatever the first pass put there stays.
                string oldConnName = GetConnParamValue(oldConn, ConnParamAttrNameValue);
                if (!string.IsNullOrEmpty(oldConnName))
                {
                    // temp is a live list over the output, so names appended earlier in this loop
                    // are seen by later lookups and by the suffix search.
                    XmlNodeList temp = newPredefinedConnectionsDoc2.GetElementsByTagName(TagConnection);
                    XmlNode newConn = FindCorrespondingConnection(temp, oldConnName);

                    // A user connection whose name is not in the output is appended as a copy
                    // under the parent of the output's first connection.
                    if (newConn == null)
                    {
                        // Connection name does not exist at all, append
                        temp[0].ParentNode.AppendChild(newPredefinedConnectionsDoc2.ImportNode(oldConn, true));
                    }
                    else if ((String.Compare(GetConnParamValue(oldConn, ConnParamAttrNameProtocolType),GetConnParamValue(newConn, ConnParamAttrNameProtocolType),true) != 0) ||
                                (String.Compare(GetConnParamValue(oldConn, ConnParamAttrNameDeviceType), GetConnParamValue(newConn, ConnParamAttrNameDeviceType), true) != 0) ||
                                (String.Compare(GetConnParamValue(oldConn, ConnParamAttrNamePortType), GetConnParamValue(newConn, ConnParamAttrNamePortType), true) != 0))
                    {
                            // Connection name exists but with different type (protocol/device/port), append with suffix
                            int i = 1;
                            // The name matches but the protocol, device or port type differs;
                            // these are compared ignoring case, with null equal only to null. The
                            // user's copy is kept under a new name, with suffixes counting up from
                            // _1 until the name is free in both the output and the user's file.
                            // For example, if Link_1 is already taken, a user connection Link
                            // becomes Link_2.
                            string temp2 = oldConnName;
                            oldConnName = temp2 + "_" + i;
                            while (FindCorrespondingConnection(temp, oldConnName) != null || FindCorrespondingConnection(oldConns, oldConnName) != null)
                            {
                                i++;
                                oldConnName = temp2 + "_" + i;
                            }

                            // The rename edits the user's node, so FindCorrespondingConnection on
                            // oldConns sees the new name when later user connections pick their
                            // suffixes.
                            SetConnParamValue(oldConn, ConnParamAttrNameValue, oldConnName);
                            temp[0].ParentNode.AppendChild(newPredefinedConnectionsDoc2.ImportNode(oldConn, true));
                    }
                }
            }

            return newPredefinedConnectionsDoc2;
        }


        /// <summary>
        /// Follows the same scheme as MergeDefaultConnections, but on the scan network template. It
        /// pairs by type triple only, leaves out user connections without a template counterpart,
        /// and copies upgraded matches into the output. It has no modem exception, adds no Username
        /// parameter and does not restore legacy names.
        /// </summary>
        private static XmlDocument MergeScanNetworkConnections(string toUpgradeConnectionsFilePath)
        {
            
            XmlDocument toUpgradeConnectionsDoc = new XmlDocument();
            XmlDocument oldConnectionsDoc = new XmlDocument();
            XmlDocument newConnectionsDoc = new XmlDocument();

            try
            {
                toUpgradeConnectionsDoc.XmlResolver = null;
                toUpgradeConnectionsDoc.Load(toUpgradeConnectionsFilePath);
            }
            catch (Exception ex)
            {
                ProgramLog.Error(string.Format("Unable to load scan network connections from xml file: {0}, reason: {1}, exception type: {2}.", toUpgradeConnectionsFilePath, ex.Message, ex.GetType().ToString()));
                return null;
            }


            try
            {
                oldConnectionsDoc.Load(TemplateScanNetworkConnectionsFilePath);
                newConnectionsDoc.Load(TemplateScanNetworkConnectionsFilePath);
            }
            catch (Exception ex)
            {
                ProgramLog.Error(string.Format("Unable to load scan network connections from xml file: {0}, reason: {1}, exception type: {2}.", TemplateScanNetworkConnectionsFilePath, ex.Message, ex.GetType().ToString()));
                return null;
            }

            XmlNodeList toUpgradeConns = toUpgradeConnectionsDoc.GetElementsByTagName(TagConnection);
            XmlNodeList oldConns = oldConnectionsDoc.GetElementsByTagName(TagConnection);

            // Update some parameters of older connections
            foreach (XmlNode oldConn in oldConns)
            {
                string oldConnName = GetConnParamValue(oldConn, ConnParamAttrNameValue);
                string oldConnProtType = GetConnParamValue(oldConn, ConnParamAttrNameProtocolType);
                string oldConnDevType = GetConnParamValue(oldConn, ConnParamAttrNameDeviceType);
                string oldConnPortType = GetConnParamValue(oldConn, ConnParamAttrNamePortType);

                if (!string.IsNullOrEmpty(oldConnProtType) &&
                    !string.IsNullOrEmpty(oldConnDevType) &&
                    !string.IsNullOrEmpty(oldConnPortType))
                {
                    XmlNode toUpgradeConn = FindCorrespondingConnection(toUpgradeConns, oldConnProtType, oldConnDevType, oldConnPortType);

                    if (toUpgradeConn != null)
                    {
                        // The user's node is edited in memory and imported as a deep copy; this
                        // method does not change the user's file.
                        UpgradeResponseTime(toUpgradeConn);
                        UpgradeResetResponse(toUpgradeConn);
                        UpgradeTryCount(toUpgradeConn);
                        UpgradePassword(toUpgradeConn);
                        UpgradeFixedIncomingTCPPort(toUpgradeConn);
                        XmlNodeList temp = newConnectionsDoc.GetElementsByTagName(TagConnection);
                        XmlNode newConn = FindCorrespondingConnection(temp, oldConnProtType, oldConnDevType, oldConnPortType);
                        newConn.ParentNode.ReplaceChild(newConnectionsDoc.ImportNode(toUpgradeConn, true), newConn);
                    }
                }
            }

            return newConnectionsDoc;
        }

        /// <summary>
        /// Checks only that the file exists. An unreadable template still makes the later load
        /// fail, and the merge then returns null.
        /// </summary>
        private static bool IsOrgDefaultConnectionsFilePresent()
        {
            return File.Exists(TemplateDefaultConnectionsFilePath);
        }

        private static bool IsOrgPredefinedConnectionsFilePresent()
        {
            return File.Exists(TemplatePredefinedConnectionsFilePath);
        }

        private static bool IsOrgScanNetworkConnectionsFilePresent()
        {
            return File.Exists(TemplateScanNetworkConnectionsFilePath);
        }

        #endregion private methods
    }
}
