/*
 * Inserts model elements (user accounts, substations, voltage levels, bays, devices, device ports,
 * folders, files and serial, Ethernet, modem and parallel connections) into an OLE DB database
 * through stored procedures, one Visit method per element type. Each method checks its input,
 * calls CheckTransaction, binds element fields and usually the parent's DatabaseId positionally,
 * runs the procedure and then reads MAX(id) from the matching table back into element.DatabaseId.
 * Children read their parent's DatabaseId, so a parent is visited before its children for that
 * foreign key to be the stored one. OleDbExceptions are rethrown as DatabaseErrorException.
 */
using System;
using System.Data.OleDb;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Data.Model.Configuration.Connection;
using System.Data;
using Studio.Data.Model.Exceptions.DatabaseAdapter;

namespace Studio.Data.Library.Storage.DatabaseVisitors
{
    /// <summary>
    /// This class contains the queries that Create in the DB49
    /// </summary>
    internal class InsertVisitor : AbstractVisitor
    {
        #region Constructor

        /// <summary>
        /// Constructor 
        /// </summary>
        /// <param name="connection">Connection used to execute Queries</param>
        internal InsertVisitor(OleDbConnection connection) : base(connection)
        {
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Insert the Account in the DB49
        /// </summary>
        /// <param name="element">Account to insert in the DB49</param> 
        public override void VisitACUser(ACUser element)
        {
            // Only the element itself is checked here; an account row carries no parent id, unlike
            // the hierarchy elements further down, so no parent type is required.
            Utilities.CheckInput(element);
            // Called before any command is built, so every command in this method, the insert and
            // the id lookup, is created with the same base-class Connection and Transaction.
            CheckTransaction();

            try
            {
                // The command is disposed at the end of the using block, before GetMaxIdFromTable
                // creates its own command on the same connection and transaction.
                using (OleDbCommand insertAccountInDb = new OleDbCommand("insQryACUser", Connection, Transaction))
                {
                    insertAccountInDb.CommandType = CommandType.StoredProcedure;
                    // The OLE DB provider binds parameters by position, not by name, so "1" to
                    // "13" only label them; the Add order must match the parameter order of
                    // insQryACUser, and moving or inserting a line shifts every value after it.
                    insertAccountInDb.Parameters.Add(new OleDbParameter("1", element.Login));
                    insertAccountInDb.Parameters.Add(new OleDbParameter("2", element.Password));
                    insertAccountInDb.Parameters.Add(new OleDbParameter("3", element.ACLevel));
                    insertAccountInDb.Parameters.Add(new OleDbParameter("4", element.IsBuildIn));
                    insertAccountInDb.Parameters.Add(new OleDbParameter("5", element.Name));
                    insertAccountInDb.Parameters.Add(new OleDbParameter("6", element.Lastname));
                    insertAccountInDb.Parameters.Add(new OleDbParameter("7", element.Description));
                    insertAccountInDb.Parameters.Add(new OleDbParameter("8", element.ExpiresEndTimeStamp));
                    insertAccountInDb.Parameters.Add(new OleDbParameter("9", element.ChPass));
                    insertAccountInDb.Parameters.Add(new OleDbParameter("10", element.NoTimeLimit));
                    insertAccountInDb.Parameters.Add(new OleDbParameter("11", element.IsBlocked));
                    insertAccountInDb.Parameters.Add(new OleDbParameter("12", element.IsHidden));
                    insertAccountInDb.Parameters.Add(new OleDbParameter("13", element.IsAdmin));

                    // The affected-row count is ignored; success is judged only by the absence of
                    // an OleDbException.
                    insertAccountInDb.ExecuteNonQuery();
                }

                // The new row's key is taken as the largest id in tblACUser, read right after the
                // insert in the same transaction, so the element's DatabaseId equals whatever id
                // is highest at that moment.
                element.DatabaseId = GetMaxIdFromTable("tblACUser");
            }
            catch (OleDbException exc)
            {
                // Only OleDbException is translated; the wrapper carries the element's Name and
                // Parent plus the provider error. Exceptions from the input checks above the try
                // block propagate unchanged.
                throw new DatabaseErrorException(element.Name, element.Parent, exc);
            }
        }

        /// <summary>
        /// Insert the Substation in the DB49
        /// </summary>
        /// <param name="element">Station to insert in the DB49</param>
        public override void VisitSubStation(DataSubStation element)
        {
            // Substations sit at the top of the stored hierarchy here: only the element is checked
            // and no parent id is sent, just name and description.
            Utilities.CheckInput(element);
            CheckTransaction();

            try
            {
                // The procedure receives two positional values, name then description, so their
                // Add order must match insQrySubstation.
                using (OleDbCommand insertSubstationInDb = new OleDbCommand("insQrySubstation", Connection, Transaction))
                {
                    insertSubstationInDb.CommandType = CommandType.StoredProcedure;
                    insertSubstationInDb.Parameters.Add(new OleDbParameter("1", element.Name));
                    insertSubstationInDb.Parameters.Add(new OleDbParameter("2", element.Description));

                    insertSubstationInDb.ExecuteNonQuery();
                }

                // Voltage levels, devices and folders read this DatabaseId from their substation
                // parent, so it must be set before those children are visited.
                element.DatabaseId = GetMaxIdFromTable("tblSubstation");
            }
            catch (OleDbException exc)
            {
                throw new DatabaseErrorException(element.Name, element.Parent, exc);
            }
        }

        /// <summary>
        /// Insert the Voltage level in the DB49
        /// </summary>
        /// <param name="element">Voltage level to insert in the DB49</param>
        public override void VisitVoltageLevel(DataVoltageLevel element)
        {
            // The returned parent, typed as IDatabaseElement, supplies the foreign key; its
            // DatabaseId only refers to a stored row once that parent has itself been inserted and
            // had its id read back.
            var parent = Utilities.CheckInputAndInputParentType<IDatabaseElement>(element);
            CheckTransaction();

            try
            {
                using (OleDbCommand insertVLevelInDb = new OleDbCommand("insQryVoltageLevel", Connection, Transaction))
                {
                    insertVLevelInDb.CommandType = CommandType.StoredProcedure;
                    // The parent's id comes first because insQryVoltageLevel takes the link before
                    // the name and description; position, not the "1" label, decides this.
                    insertVLevelInDb.Parameters.Add(new OleDbParameter("1", parent.DatabaseId));
                    insertVLevelInDb.Parameters.Add(new OleDbParameter("2", element.Name));
                    insertVLevelInDb.Parameters.Add(new OleDbParameter("3", element.Description));
                    insertVLevelInDb.ExecuteNonQuery();
                }

                // Bays and devices placed under this voltage level read this id as their parent
                // link.
                element.DatabaseId = GetMaxIdFromTable("tblVoltageLevel");
            }
            catch (OleDbException exc)
            {
                throw new DatabaseErrorException(element.Name, element.Parent, exc);
            }
        }

        /// <summary>
        /// Insert the Bay in the DB49
        /// </summary>
        /// <param name="element">Bay to insert in the DB49</param>
        public override void VisitBay(DataBay element)
        {
            // Same pattern as VisitVoltageLevel: the checked parent's DatabaseId is the first
            // positional value and links the bay row to its parent row.
            var parent = Utilities.CheckInputAndInputParentType<IDatabaseElement>(element);
            CheckTransaction();

            try
            {
                using (OleDbCommand insertBayInDb = new OleDbCommand("insQryBay", Connection, Transaction))
                {
                    insertBayInDb.CommandType = CommandType.StoredProcedure;
                    insertBayInDb.Parameters.Add(new OleDbParameter("1", parent.DatabaseId));
                    insertBayInDb.Parameters.Add(new OleDbParameter("2", element.Name));
                    insertBayInDb.Parameters.Add(new OleDbParameter("3", element.Description));
                    insertBayInDb.ExecuteNonQuery();
                }

                // The id read back here is what devices, folders and connections under this bay
                // send as their bay link.
                element.DatabaseId = GetMaxIdFromTable("tblBay");
            }
            catch (OleDbException exc)
            {
                throw new DatabaseErrorException(element.Name, parent, exc);
            }
        }

        /// <summary>
        /// Insert the Device in the DB49
        /// </summary>
        /// <param name="element">Device to insert in the DB49</param>
        public override void VisitDevice(DataDevice element)
        {
            // Only the element is checked; a device may have a parent of any kind or none, and the
            // link columns are worked out below instead of by the input check.
            Utilities.CheckInput(element);
            CheckTransaction();

            // -1 marks "no parent of this kind". Exactly one of the three ids is replaced when the
            // parent is a substation, voltage level or bay; any other parent, or none, leaves all
            // three at -1. Example: a device under a bay with DatabaseId 12 sends (-1, -1, 12).
            long deviceParentStationId = -1, deviceParentVoltageLevel = -1, deviceParentBay = -1;
            // The as-cast yields null both for a missing parent and for a parent that is not an
            // IDatabaseElement, and both cases keep the -1 defaults.
            var dbParent = element.Parent as IDatabaseElement;
            if (dbParent != null)
            {
                if (dbParent is DataSubStation)
                {
                    deviceParentStationId = dbParent.DatabaseId;
                }
                else if (dbParent is DataVoltageLevel)
                {
                    deviceParentVoltageLevel = dbParent.DatabaseId;
                }
                else if (dbParent is DataBay)
                {
                    deviceParentBay = dbParent.DatabaseId;
                }
            }

            try
            {
                using (OleDbCommand insertDeviceInDb = new OleDbCommand("insQryDevice", Connection, Transaction))
                {
                    insertDeviceInDb.CommandType = CommandType.StoredProcedure;
                    // These names are also only labels; position decides which stored-procedure
                    // parameter receives each value, so this list must stay in step with
                    // insQryDevice, starting with the three parent links.
                    insertDeviceInDb.Parameters.Add(new OleDbParameter("paramSubstation", deviceParentStationId));
                    insertDeviceInDb.Parameters.Add(new OleDbParameter("paramVoltageLevel", deviceParentVoltageLevel));
                    insertDeviceInDb.Parameters.Add(new OleDbParameter("paramBay", deviceParentBay));
                    insertDeviceInDb.Parameters.Add(new OleDbParameter("paramProtocolType", element.ProtocolType));
                    // Text values pass through Utilities.ShrinkToFit with a per-field limit of 50
                    // or 255; a new text field added here follows the same pattern with the limit
                    // that belongs to its column.
                    insertDeviceInDb.Parameters.Add(new OleDbParameter("paramName", Utilities.ShrinkToFit(element.Name, 50)));
                    insertDeviceInDb.Parameters.Add(new OleDbParameter("paramDescription", Utilities.ShrinkToFit(element.Description, 255)));
                    insertDeviceInDb.Parameters.Add(new OleDbParameter("paramType", Utilities.ShrinkToFit(element.Type, 50)));
                    insertDeviceInDb.Parameters.Add(new OleDbParameter("paramModel", Utilities.ShrinkToFit(element.Model, 50)));
                    insertDeviceInDb.Parameters.Add(new OleDbParameter("paramModelID", Utilities.ShrinkToFit(element.ModelId, 50)));
                    insertDeviceInDb.Parameters.Add(new OleDbParameter("paramSerial", Utilities.ShrinkToFit(element.Serial, 50)));
                    // Flags, numbers and enums such as ProtocolType, IsAssociated and IsTemplate
                    // are passed as they are, without ShrinkToFit.
                    insertDeviceInDb.Parameters.Add(new OleDbParameter("paramIsAssociated", element.IsAssociated));
                    insertDeviceInDb.Parameters.Add(new OleDbParameter("paramLanguage", Utilities.ShrinkToFit(element.Language, 50)));
                    insertDeviceInDb.Parameters.Add(new OleDbParameter("paramDataModel", Utilities.ShrinkToFit(element.DataModel, 255)));
                    insertDeviceInDb.Parameters.Add(new OleDbParameter("paramDevDescription", Utilities.ShrinkToFit(element.DeviceDescription, 50)));
                    insertDeviceInDb.Parameters.Add(new OleDbParameter("paramDevPlantReference", Utilities.ShrinkToFit(element.DevicePlantReference, 50)));
                    insertDeviceInDb.Parameters.Add(new OleDbParameter("paramDevMinorSoftwareVersion", Utilities.ShrinkToFit(element.DeviceMinorSoftwareVersion, 255)));
                    insertDeviceInDb.Parameters.Add(new OleDbParameter("paramSclFileId", Utilities.ShrinkToFit(element.SclFileId, 255)));
                    insertDeviceInDb.Parameters.Add(new OleDbParameter("paramSclIedName", Utilities.ShrinkToFit(element.SclIedName, 255)));
                    insertDeviceInDb.Parameters.Add(new OleDbParameter("paramModelIssue", Utilities.ShrinkToFit(element.ModelIssue, 255)));
                    insertDeviceInDb.Parameters.Add(new OleDbParameter("paramIsTemplate", element.IsTemplate));
                    insertDeviceInDb.Parameters.Add(new OleDbParameter("paramIdTemplate", Utilities.ShrinkToFit(element.IdTemplate, 255)));
                    insertDeviceInDb.Parameters.Add(new OleDbParameter("paramReserved3", string.Empty));
                    insertDeviceInDb.Parameters.Add(new OleDbParameter("paramExpectedDatamodelName", Utilities.ShrinkToFit(element.ExpectedDatamodelName, 50)));
                    // IEC61850EditionMode and IsS30Device are bound directly as values; only their
                    // position in this list ties them to the procedure's parameters.
                    insertDeviceInDb.Parameters.Add(new OleDbParameter("paramIEC61850EditionMode", element.IEC61850EditionMode));
                    insertDeviceInDb.Parameters.Add(new OleDbParameter("paramIsS30Device", element.IsS30Device));
                    insertDeviceInDb.Parameters.Add(new OleDbParameter("paramSRSerial", Utilities.ShrinkToFit(element.SafeRepositorySerialNumber, 255)));
                    insertDeviceInDb.Parameters.Add(new OleDbParameter("paramSRReference", Utilities.ShrinkToFit(element.SafeRepositoryReference, 255)));
                    insertDeviceInDb.Parameters.Add(new OleDbParameter("paramExtendedModel", Utilities.ShrinkToFit(element.ExtendedModel, 255)));
                    insertDeviceInDb.Parameters.Add(new OleDbParameter("paramFullSoftwareVersion", Utilities.ShrinkToFit(element.FullSoftwareVersion, 255)));
                    insertDeviceInDb.ExecuteNonQuery();
                }

                // Device ports read this id through their parent when they are inserted.
                element.DatabaseId = GetMaxIdFromTable("tblDevice");
            }
            catch (OleDbException exc)
            {
                throw new DatabaseErrorException(element.Name, element.Parent, exc);
            }
        }

        /// <summary>
        /// Insert the Device Port in the DB49
        /// </summary>
        /// <param name="element">Device Port to insert in the DB49</param>
        public override void VisitDevicePort(DataDevicePort element)
        {
            // The device port's parent must be an IDatabaseElement; its DatabaseId becomes the
            // port's device link.
            var parent = Utilities.CheckInputAndInputParentType<IDatabaseElement>(element);
            CheckTransaction();

            try
            {
                using (OleDbCommand insertDevicePortInDb =
                    new OleDbCommand("insQryDevicePort", Connection, Transaction))
                {
                    insertDevicePortInDb.CommandType = CommandType.StoredProcedure;
                    // paramDevice is the first positional value; ProtocolType and IsDefault follow
                    // in the order insQryDevicePort expects.
                    insertDevicePortInDb.Parameters.Add(new OleDbParameter("paramDevice", parent.DatabaseId));
                    insertDevicePortInDb.Parameters.Add(new OleDbParameter("paramProtocolId", element.ProtocolType));
                    insertDevicePortInDb.Parameters.Add(new OleDbParameter("paramDefault", element.IsDefault));
                    insertDevicePortInDb.ExecuteNonQuery();
                }

                // Folders and connections under this port use this id as their port link.
                element.DatabaseId = GetMaxIdFromTable("tblDevicePort");
            }
            catch (OleDbException exc)
            {
                throw new DatabaseErrorException(element.Name, element.Parent, exc);
            }
        }

        /// <summary>
        /// Insert the Folder in the DB49
        /// </summary>
        /// <param name="element">Folder to insert in the DB49</param>
        public override void VisitFileFolder(DataFileFolder element)
        {
            // The parent only has to be an IElement here; whether it is a database element is
            // decided below, and a parent that is not an IDatabaseElement leaves every link at -1.
            Utilities.CheckInputAndInputParentType<IElement>(element);
            CheckTransaction();

            try
            {
                using (OleDbCommand insertFolderInDb = new OleDbCommand("insQryFolder", Connection, Transaction))
                {
                    insertFolderInDb.CommandType = CommandType.StoredProcedure;
                    // Five candidate parent links, each -1 when unused; the procedure always
                    // receives all five, filled according to the parent's type.
                    long parentDevicePortId = -1, parentFolderId = -1,
                         parentVoltageLevelId = -1, parentBayId = -1, parentSubstationId = -1;
                    // Null here means either no parent or a parent that is not stored in the
                    // database; in both cases the folder is inserted with all links at -1.
                    var parent = element.Parent as IDatabaseElement;
                    if (parent != null)
                    {
                        // Nested folder: the parent folder's id is sent, plus one ancestor
                        // container found by GetFirstParentByType. The first non-null in the order
                        // port, bay, voltage level, substation is used, so one link is set at
                        // most. Example: a folder under folder 30, which sits under bay 12 with no
                        // port above it, sends parentFolderId 30, parentBayId 12 and -1 for the
                        // rest.
                        if (parent is DataFileFolder)
                        {
                            parentFolderId = parent.DatabaseId;
                            // All four ancestor lookups run before any is tested, even though only
                            // the first non-null one in the else-if chain below is used.
                            var devicePort = parent.GetFirstParentByType<DataDevicePort>();
                            var dbBay = parent.GetFirstParentByType<DataBay>();
                            var dbVoltageLevel = parent.GetFirstParentByType<DataVoltageLevel>();
                            var dbSubstation = parent.GetFirstParentByType<DataSubStation>();
                            if (devicePort != null)
                            {
                                parentDevicePortId = devicePort.DatabaseId;
                            }
                            else if (dbBay != null)
                            {
                                parentBayId = dbBay.DatabaseId;
                            }
                            else if (dbVoltageLevel != null)
                            {
                                parentVoltageLevelId = dbVoltageLevel.DatabaseId;
                            }
                            else if (dbSubstation != null)
                            {
                                parentSubstationId = dbSubstation.DatabaseId;
                            }
                        }
                        else
                        {
                            // Direct child of a container: the first matching type test sets
                            // exactly one link, tried in the order port, bay, voltage level,
                            // substation, device.
                            if (parent is DataDevicePort)
                            {
                                parentDevicePortId = parent.DatabaseId;
                            }
                            else if (parent is DataBay)
                            {
                                parentBayId = parent.DatabaseId;
                            }
                            else if (parent is DataVoltageLevel)
                            {
                                parentVoltageLevelId = parent.DatabaseId;
                            }
                            else if (parent is DataSubStation)
                            {
                                parentSubstationId = parent.DatabaseId;
                            }
                            else if (parent is DataDevice)
                            {
                                // A folder placed directly under a device is linked through that
                                // device's DefaultPort; if the device has no default port, every
                                // link stays -1.
                                var defaultPort = ((DataDevice)parent).DefaultPort;
                                if (defaultPort != null)
                                {
                                    parentDevicePortId = defaultPort.DatabaseId;
                                }
                            }
                            // A folder whose parent is not another folder never carries a
                            // parent-folder link.
                            parentFolderId = -1;
                        }
                    }

                    // Position order must match insQryFolder: the port and parent-folder links
                    // come first, and the substation, voltage level and bay links come last.
                    insertFolderInDb.Parameters.Add(new OleDbParameter("paramDevicePort", parentDevicePortId));
                    insertFolderInDb.Parameters.Add(new OleDbParameter("paramParentFolder", parentFolderId));
                    insertFolderInDb.Parameters.Add(new OleDbParameter("paramType", element.FolderTypeId));
                    insertFolderInDb.Parameters.Add(new OleDbParameter("paramFolderName", element.FolderName));
                    insertFolderInDb.Parameters.Add(new OleDbParameter("paramIsActive", element.IsActive));
                    insertFolderInDb.Parameters.Add(new OleDbParameter("paramFilter", element.Filter));
                    insertFolderInDb.Parameters.Add(new OleDbParameter("paramDescription", element.Description));
                    insertFolderInDb.Parameters.Add(new OleDbParameter("paramSubstation", parentSubstationId));
                    insertFolderInDb.Parameters.Add(new OleDbParameter("paramVoltageLevel", parentVoltageLevelId));
                    insertFolderInDb.Parameters.Add(new OleDbParameter("paramBay", parentBayId));
                    insertFolderInDb.ExecuteNonQuery();
                }

                // Child folders and files read this id from their parent when they are inserted.
                element.DatabaseId = GetMaxIdFromTable("tblFolder");

                // Folders that are not user data folders get their type name and description
                // filled from qryFolderType after the insert; user data folders keep whatever the
                // caller set.
                if (!element.IsUserDataFolder)
                {
                    using (OleDbCommand folderCmd =
                        new OleDbCommand("qryFolderType", Connection, Transaction))
                    {
                        folderCmd.CommandType = CommandType.StoredProcedure;
                        // The lookup uses the same FolderTypeId that was just written to the
                        // folder row.
                        folderCmd.Parameters.Add(new OleDbParameter("paramFolderType", element.FolderTypeId));

                        using (OleDbDataReader dr = folderCmd.ExecuteReader())
                        {
                            // Every returned row is read, so if several come back the last row's
                            // non-null values win; with no rows both properties stay unchanged.
                            while (dr.Read())
                            {
                                // A null column leaves the element's current value in place
                                // instead of overwriting it.
                                if (!dr.IsDBNull(dr.GetOrdinal("name")))
                                {
                                    element.FolderTypeName = dr.GetString(dr.GetOrdinal("name"));
                                }
                                if (!dr.IsDBNull(dr.GetOrdinal("description")))
                                {
                                    // This changes only the in-memory element; the folder row just
                                    // inserted keeps the description that was sent with
                                    // paramDescription above.
                                    element.Description = dr.GetString(dr.GetOrdinal("description"));
                                }
                            }
                        }
                    }
                }
            }
            catch (OleDbException exc)
            {
                // The folder-type read sits inside the same try, so its OleDbExceptions are
                // wrapped the same way as those from the insert.
                throw new DatabaseErrorException(element.Name, element.Parent, exc);
            }
        }

        /// <summary>
        /// Insert the File in the DB49
        /// </summary>
        /// <param name="element">File to insert in the DB49</param>
        public override void VisitFile(DataFile element)
        {
            // The checked parent's DatabaseId is the first positional value and links the file row
            // to its parent row.
            var parent = Utilities.CheckInputAndInputParentType<IDatabaseElement>(element);
            CheckTransaction();

            // IsDefault is forced to false on the element before the insert, so every file row is
            // stored as not default and the element shows false afterwards, whatever the caller
            // set.
            element.IsDefault = false;
            try
            {
                using (OleDbCommand insertFileInDb = new OleDbCommand("insQryFile", Connection, Transaction))
                {
                    insertFileInDb.CommandType = CommandType.StoredProcedure;
                    // Seven positional values; their Add order must match insQryFile, with the
                    // parent link first.
                    insertFileInDb.Parameters.Add(new OleDbParameter("1", parent.DatabaseId));
                    insertFileInDb.Parameters.Add(new OleDbParameter("2", element.Name));
                    insertFileInDb.Parameters.Add(new OleDbParameter("3", element.Description));
                    insertFileInDb.Parameters.Add(new OleDbParameter("4", element.OriginalName));
                    // The original date and time are bound as two separate values, fifth and
                    // sixth, taken straight from the element.
                    insertFileInDb.Parameters.Add(new OleDbParameter("5", element.OriginalDate));
                    insertFileInDb.Parameters.Add(new OleDbParameter("6", element.OriginalTime));
                    insertFileInDb.Parameters.Add(new OleDbParameter("7", element.IsDefault));
                    insertFileInDb.ExecuteNonQuery();
                }

                // The id is read back from tblFile once the insert has succeeded.
                element.DatabaseId = GetMaxIdFromTable("tblFile");
            }
            catch (OleDbException exc)
            {
                throw new DatabaseErrorException(element.Name, element.Parent, exc);
            }
        }

        /// <summary>
        /// Connection Folders are not stored in the DB49
        /// </summary>
        /// <param name="element">Connection Folder</param>
        public override void VisitConnectionFolder(DataConnectionFolder element)
        {
        }

        /// <summary>
        /// Insert the Serial Connection in the DB49
        /// </summary>
        /// <param name="element">Serial Connection to insert in the DB49</param>
        public override void VisitSerialConnection(DataSerialConnection element)
        {
            // The parent's DatabaseId is the connection's port link and is sent 14th below.
            var parent = Utilities.CheckInputAndInputParentType<IDatabaseElement>(element);
            CheckTransaction();

            // Runs before the insert so the IsDefault flag it may change is the one written to the
            // row. Example: a first connection under a collection with no default element is
            // stored with IsDefault true; a later one is stored with false even if the caller set
            // true.
            ValidateDefaultParam(element, parent);
            try
            {
                using (OleDbCommand insertSerialConnection =
                    new OleDbCommand("insQrySerialConnection", Connection, Transaction))
                {
                    insertSerialConnection.CommandType = CommandType.StoredProcedure;
                    // Parameters are bound by position, so the order here, not the "1" to "27"
                    // labels, must match insQrySerialConnection.
                    insertSerialConnection.Parameters.Add(new OleDbParameter("1", element.Address));
                    insertSerialConnection.Parameters.Add(new OleDbParameter("2", element.BaudRate));
                    insertSerialConnection.Parameters.Add(new OleDbParameter("3", element.BusyCount));
                    insertSerialConnection.Parameters.Add(new OleDbParameter("4", element.BusyHoldoff));
                    insertSerialConnection.Parameters.Add(new OleDbParameter("5", element.DataLen));
                    insertSerialConnection.Parameters.Add(new OleDbParameter("6", element.Description));
                    insertSerialConnection.Parameters.Add(new OleDbParameter("7", element.Framing));
                    insertSerialConnection.Parameters.Add(new OleDbParameter("8", element.GlobalTransmit));
                    insertSerialConnection.Parameters.Add(new OleDbParameter("9", element.IsDefault));
                    insertSerialConnection.Parameters.Add(new OleDbParameter("10", element.Name));
                    insertSerialConnection.Parameters.Add(new OleDbParameter("11", element.Parity));
                    insertSerialConnection.Parameters.Add(new OleDbParameter("12", element.Password));
                    insertSerialConnection.Parameters.Add(new OleDbParameter("13", element.Port));
                    // The parent link sits 14th because this procedure expects it there; other
                    // connection procedures in this class take it first.
                    insertSerialConnection.Parameters.Add(new OleDbParameter("14", parent.DatabaseId));
                    insertSerialConnection.Parameters.Add(new OleDbParameter("15", element.ResetResponse));
                    insertSerialConnection.Parameters.Add(new OleDbParameter("16", element.Response));
                    insertSerialConnection.Parameters.Add(new OleDbParameter("17", element.StopBits));
                    insertSerialConnection.Parameters.Add(new OleDbParameter("18", element.TransmitDelay));
                    insertSerialConnection.Parameters.Add(new OleDbParameter("19", element.TryCount));
                    insertSerialConnection.Parameters.Add(new OleDbParameter("20", element.ActivateRTS));
                    insertSerialConnection.Parameters.Add(new OleDbParameter("21", element.ActivateRTSOnSend));
                    insertSerialConnection.Parameters.Add(new OleDbParameter("22", element.ActivateDTR));
                    // PortType is cast to int so the enum is sent as its numeric value.
                    insertSerialConnection.Parameters.Add(new OleDbParameter("23", (int)element.PortType));
                    insertSerialConnection.Parameters.Add(new OleDbParameter("24", string.Empty));
                    insertSerialConnection.Parameters.Add(new OleDbParameter("25", string.Empty));
                    insertSerialConnection.Parameters.Add(new OleDbParameter("26", string.Empty));
                    insertSerialConnection.Parameters.Add(new OleDbParameter("27", element.Username));
                    insertSerialConnection.ExecuteNonQuery();
                }

                // DatabaseId is set only after the insert succeeds; on an OleDbException the
                // element keeps its previous id.
                element.DatabaseId = GetMaxIdFromTable("tblSerialConnection");
            }
            catch (OleDbException exc)
            {
                throw new DatabaseErrorException(element.Name, element.Parent, exc);
            }
        }

        /// <summary>
        /// Insert the Ethernet Connection in the DB49
        /// </summary>
        /// <param name="element">Ethernet Connection to insert in the DB49</param>
        public override void VisitEthernetConnection(DataEthernetConnection element)
        {

            // The checked parent's DatabaseId is sent first as the port link.
            var parent = Utilities.CheckInputAndInputParentType<IDatabaseElement>(element);
            CheckTransaction();

            // May change element.IsDefault before it is bound as paramIsDefault below.
            ValidateDefaultParam(element, parent);
            try
            {
                using (OleDbCommand insertEthernetConnection =
                    new OleDbCommand("insQryEthernetConnection", Connection, Transaction))
                {
                    insertEthernetConnection.CommandType = CommandType.StoredProcedure;
                    // Position decides the binding: the list must match insQryEthernetConnection,
                    // with the port link first.
                    insertEthernetConnection.Parameters.Add(new OleDbParameter("paramDevicePort", parent.DatabaseId));
                    insertEthernetConnection.Parameters.Add(new OleDbParameter("paramDeviceAddress", element.DeviceAddress));
                    insertEthernetConnection.Parameters.Add(new OleDbParameter("paramBus", element.Bus));
                    insertEthernetConnection.Parameters.Add(new OleDbParameter("paramBusyCount", element.BusyCount));
                    insertEthernetConnection.Parameters.Add(new OleDbParameter("paramBusyHoldoff", element.BusyHoldoff));
                    insertEthernetConnection.Parameters.Add(new OleDbParameter("paramDescription", element.Description));
                    insertEthernetConnection.Parameters.Add(new OleDbParameter("paramEthernetAddress", element.EthernetAddress));
                    insertEthernetConnection.Parameters.Add(new OleDbParameter("paramEthernetPort", element.EthernetPort));
                    insertEthernetConnection.Parameters.Add(new OleDbParameter("paramGlobalTransmit", element.GlobalTransmit));
                    insertEthernetConnection.Parameters.Add(new OleDbParameter("paramIsDefault", element.IsDefault));
                    insertEthernetConnection.Parameters.Add(new OleDbParameter("paramName", element.Name));
                    insertEthernetConnection.Parameters.Add(new OleDbParameter("paramPassword", element.Password));
                    insertEthernetConnection.Parameters.Add(new OleDbParameter("paramResetResponse", element.ResetResponse));
                    insertEthernetConnection.Parameters.Add(new OleDbParameter("paramResponse", element.Response));
                    insertEthernetConnection.Parameters.Add(new OleDbParameter("paramTrensmitDelay", element.TransmitDelay));
                    insertEthernetConnection.Parameters.Add(new OleDbParameter("paramTryCount", element.TryCount));
                    insertEthernetConnection.Parameters.Add(new OleDbParameter("paramUseFixedInPort", element.UseFixedIncomingPort));
                    insertEthernetConnection.Parameters.Add(new OleDbParameter("paramIsAttachedToBay", element.DeviceAttachedToBay));
                    // PortType is cast to int so the enum is sent as its numeric value.
                    insertEthernetConnection.Parameters.Add(new OleDbParameter("paramPortType", (int)element.PortType));
                    insertEthernetConnection.Parameters.Add(new OleDbParameter("paramReserved1", string.Empty));
                    insertEthernetConnection.Parameters.Add(new OleDbParameter("paramReserved2", string.Empty));
                    insertEthernetConnection.Parameters.Add(new OleDbParameter("paramReserved3", string.Empty));

                    insertEthernetConnection.ExecuteNonQuery();
                }

                // The id is read back from tblEthernetConnection in the same transaction as the
                // insert.
                element.DatabaseId = GetMaxIdFromTable("tblEthernetConnection");
            }
            catch (OleDbException exc)
            {
                throw new DatabaseErrorException(element.Name, element.Parent, exc);
            }
        }

        /// <summary>
        /// Insert the Modem Connection in the DB49
        /// </summary>
        /// <param name="element">Modem Connection to insert in the DB49</param>
        public override void VisitModemConnection(DataModemConnection element)
        {
            // The checked parent's DatabaseId becomes the port link sent first.
            var parent = Utilities.CheckInputAndInputParentType<IDatabaseElement>(element);
            CheckTransaction();

            // May change element.IsDefault before it is bound as paramIsDefault below.
            ValidateDefaultParam(element, parent);
            try
            {
                using (OleDbCommand insertModemConnection = new OleDbCommand("insQryModemConnection", Connection, Transaction))
                {
                    insertModemConnection.CommandType = CommandType.StoredProcedure;
                    // Order must match insQryModemConnection; the names only label the positions.
                    insertModemConnection.Parameters.Add(new OleDbParameter("paramDevicePort", parent.DatabaseId));
                    insertModemConnection.Parameters.Add(new OleDbParameter("paramBusyCount", element.BusyCount));
                    insertModemConnection.Parameters.Add(new OleDbParameter("paramBusyHoldoff", element.BusyHoldoff));
                    insertModemConnection.Parameters.Add(new OleDbParameter("paramDescription", element.Description));
                    insertModemConnection.Parameters.Add(new OleDbParameter("paramGlobalTransmit", element.GlobalTransmit));
                    insertModemConnection.Parameters.Add(new OleDbParameter("paramIsDefault", element.IsDefault));
                    insertModemConnection.Parameters.Add(new OleDbParameter("paramLineAddress", element.LineAddress));
                    insertModemConnection.Parameters.Add(new OleDbParameter("paramLocation", element.Location));
                    insertModemConnection.Parameters.Add(new OleDbParameter("paramModem", element.AvailableModem));
                    insertModemConnection.Parameters.Add(new OleDbParameter("paramName", element.Name));
                    insertModemConnection.Parameters.Add(new OleDbParameter("paramPassword", element.Password));
                    insertModemConnection.Parameters.Add(new OleDbParameter("paramPhoneNumber", element.PhoneNumber));
                    insertModemConnection.Parameters.Add(new OleDbParameter("paramAreaCode", element.AreaCode));
                    insertModemConnection.Parameters.Add(new OleDbParameter("paramCountryCode", element.CountryCode));
                    insertModemConnection.Parameters.Add(new OleDbParameter("paramResetResponse", element.ResetResponse));
                    insertModemConnection.Parameters.Add(new OleDbParameter("paramResponse", element.Response));
                    insertModemConnection.Parameters.Add(new OleDbParameter("paramTrensmitDelay", element.TransmitDelay));
                    insertModemConnection.Parameters.Add(new OleDbParameter("paramTryCount", element.TryCount));
                    // PortType is cast to int so the enum is sent as its numeric value.
                    insertModemConnection.Parameters.Add(new OleDbParameter("paramPortType", (int)element.PortType));
                    insertModemConnection.Parameters.Add(new OleDbParameter("paramUseCountryAndAreaCode", element.UseCountryAndAreaCode));
                    // element.Address is bound at the position labelled paramRelayAddress; only
                    // its position ties it to the procedure's parameter.
                    insertModemConnection.Parameters.Add(new OleDbParameter("paramRelayAddress", element.Address));
                    insertModemConnection.Parameters.Add(new OleDbParameter("paramReserved1", string.Empty));
                    insertModemConnection.Parameters.Add(new OleDbParameter("paramReserved2", string.Empty));
                    insertModemConnection.Parameters.Add(new OleDbParameter("paramReserved3", string.Empty));
                    insertModemConnection.Parameters.Add(new OleDbParameter("paramUsername", element.Username));

                    insertModemConnection.ExecuteNonQuery();
                }

                // The id is read back from tblModemConnection after the insert.
                element.DatabaseId = GetMaxIdFromTable("tblModemConnection");
            }
            catch (OleDbException exc)
            {
                throw new DatabaseErrorException(element.Name, element.Parent, exc);
            }
        }

        /// <summary>
        /// Insert the Parallel Connection in the DB49
        /// </summary>
        /// <param name="element">Parallel Connection to insert in the DB49</param>
        public override void VisitParallelConnection(DataParallelConnection element)
        {
            // The checked parent's DatabaseId becomes the port link sent first.
            var parent = Utilities.CheckInputAndInputParentType<IDatabaseElement>(element);
            CheckTransaction();

            // May change element.IsDefault before it is bound as paramIsDefault below.
            ValidateDefaultParam(element, parent);
            try
            {
                using (OleDbCommand insertParallelConnection =
                    new OleDbCommand("insQryParallelConnection", Connection, Transaction))
                {
                    insertParallelConnection.CommandType = CommandType.StoredProcedure;
                    // Order must match insQryParallelConnection, with the port link first.
                    insertParallelConnection.Parameters.Add(new OleDbParameter("paramDevicePort", parent.DatabaseId));
                    insertParallelConnection.Parameters.Add(new OleDbParameter("paramDescription", element.Description));
                    insertParallelConnection.Parameters.Add(new OleDbParameter("paramIsDefault", element.IsDefault));
                    insertParallelConnection.Parameters.Add(new OleDbParameter("paramName", element.Name));
                    insertParallelConnection.Parameters.Add(new OleDbParameter("paramPassword", element.Password));
                    insertParallelConnection.Parameters.Add(new OleDbParameter("paramPort", element.Port));
                    insertParallelConnection.Parameters.Add(new OleDbParameter("paramTimeout", element.Timeout));
                    // PortType is cast to int so the enum is sent as its numeric value.
                    insertParallelConnection.Parameters.Add(new OleDbParameter("paramPortType", (int)element.PortType));
                    insertParallelConnection.Parameters.Add(new OleDbParameter("paramReserved1", string.Empty));
                    insertParallelConnection.Parameters.Add(new OleDbParameter("paramReserved2", string.Empty));
                    insertParallelConnection.Parameters.Add(new OleDbParameter("paramReserved3", string.Empty));
                    insertParallelConnection.ExecuteNonQuery();
                }
                // The id is read back from tblParallelConnection after the insert.
                element.DatabaseId = GetMaxIdFromTable("tblParallelConnection");
            }
            catch (OleDbException exc)
            {
                throw new DatabaseErrorException(element.Name, element.Parent, exc);
            }
        }

        #endregion

        #region private methods

        /// <summary>
        /// Utility function that can be used by all Insert Queries
        /// to get last inserted Id in a table.
        /// </summary>
        /// <param name="tableName">Table to search max Id</param>
        /// <returns>Last inserted by in the table</returns>
        private int GetMaxIdFromTable(string tableName)
        {
            // The table name is formatted into the SQL text because a table name can't be bound as
            // a parameter; every caller in this class passes a fixed table-name literal. The
            // shared Transaction puts the query in the same transaction as the preceding insert.
            using (OleDbCommand lastIdCommand = new OleDbCommand(string.Format("SELECT MAX(id) AS result FROM {0}",
                                                                           tableName),
                                                                 Connection,
                                                                 Transaction))
            {
                // ExecuteScalar returns the single MAX value as an object; the unboxing cast
                // expects a 32-bit int, so a DBNull from an empty table or an id column of another
                // type throws InvalidCastException, which the Visit methods' OleDbException
                // handlers do not catch.
                return (int)lastIdCommand.ExecuteScalar();
            }
        }

        /// <summary>
        /// Validate the Default Parameters (if element can be default).
        /// If there is no default element, we assigned this element to following
        /// Default parameters. If there is already a default element, we need to check
        /// if the current (element) is the same default element, if not we don't
        /// assign the default value for this element.
        /// </summary>
        /// <param name="element">Element to check</param>
        /// <param name="parent">Parent of the element</param>
        private void ValidateDefaultParam(IElement element, IElement parent)
        {
            // With a null element or parent nothing is changed, and IsDefault keeps the value the
            // caller set.
            if (element == null || parent == null)
            {
                return;
            }
            // The default is held by the parent's child collection, not by the parent itself; if
            // that collection does not implement IHasDefault, the flag is left alone.
            var hasDefaultInput = parent.Elements as IHasDefault;
            if (hasDefaultInput == null)
            {
                return;
            }
            // Elements that do not implement IIsDefault have no default flag to set.
            var isDefaultElement = element as IIsDefault;
            if (isDefaultElement == null)
            {
                return;
            }

            // Three outcomes: no current default makes this element the default; a different
            // default forces this one to false; when this same element is already the default, its
            // flag is left as it is.
            var defaultElement = hasDefaultInput.DefaultElement;
            if (defaultElement == null)
            {
                isDefaultElement.IsDefault = true;
            }
            else if (defaultElement != isDefaultElement)
            {
                isDefaultElement.IsDefault = false;
            }
        }

        #endregion
    }
}
