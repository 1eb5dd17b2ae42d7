using System.Data.OleDb;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Data.Model.Configuration.Connection;
using Studio.Data.Model.Exceptions.DatabaseAdapter;

namespace Studio.Data.Library.Storage.DatabaseVisitors
{
    /// <summary>
    /// Implements the Visitor interface for the elements present in a Studio database.
    /// The action performed is to update an existing element in the database.
    /// </summary>
    internal class UpdateVisitor : AbstractVisitor
    {
        /// <summary>
        /// The default constructor for an UpdateVisitor.
        /// </summary>
        /// <param name="connection"><see cref="OleDbConnection"/> that will be used to communicate with the Studio database.</param>
        internal UpdateVisitor(OleDbConnection connection) : base(connection)
        {
        }

        #region Security

        /// <summary>
        /// Visits a ACUser in order to be updated in the database.
        /// </summary>
        /// <param name="element">The element to be updated.</param>
        /// <exception cref="OleDbException">Error in the database, like a problem with the connection.</exception>
        /// <exception cref="DatabaseErrorException">The element's parent is null or the transaction is null.</exception>
        /// <exception cref="SavingNotSupportedException">The element's type is not supported to be saved.</exception>
        /// <exception cref="OperationNotSupportedException">The OleDb Connection is read-only.</exception>
        public override void VisitACUser(ACUser element)
        {
            // The element and its parent are checked before the transaction check. A failure here
            // therefore propagates as thrown by the check and is not wrapped in
            // DatabaseErrorException, because it happens outside the try block.
            Utilities.CheckInputAndInputParentType<IElement>(element);

            // CheckTransaction runs before any command is built, so a command is never created
            // against a missing transaction.
            CheckTransaction();

            try
            {
                // The command is bound to the current transaction, so this update commits or rolls
                // back together with the rest of the save.
                using (OleDbCommand cmd = new OleDbCommand("updQryACUser", Connection, Transaction))
                {
                    // The OLE DB provider binds stored-query parameters by position, not by name.
                    // The Add calls below must stay in the exact order the stored query declares
                    // its parameters, and the names only help readers. Reordering two parameters
                    // of the same type would silently write values into the wrong columns.
                    cmd.CommandType = System.Data.CommandType.StoredProcedure;

                    cmd.Parameters.Add(new OleDbParameter("paramLogin", element.Login));
                    cmd.Parameters.Add(new OleDbParameter("paramPassword", element.Password));
                    cmd.Parameters.Add(new OleDbParameter("paramACLevel", element.ACLevel));
                    cmd.Parameters.Add(new OleDbParameter("paramName", element.Name));
                    cmd.Parameters.Add(new OleDbParameter("paramLastname", element.Lastname));
                    cmd.Parameters.Add(new OleDbParameter("paramDescription", element.Description));
                    cmd.Parameters.Add(new OleDbParameter("paramIsBuildIn", element.IsBuildIn));
                    cmd.Parameters.Add(new OleDbParameter("paramChPass", element.ChPass));
                    cmd.Parameters.Add(new OleDbParameter("paramNoTimeLimit", element.NoTimeLimit));
                    cmd.Parameters.Add(new OleDbParameter("paramIsBlocked", element.IsBlocked));
                    cmd.Parameters.Add(new OleDbParameter("paramIsHidden", element.IsHidden));
                    cmd.Parameters.Add(new OleDbParameter("paramExpiresEnd", element.ExpiresEndTimeStamp));
                    cmd.Parameters.Add(new OleDbParameter("paramIsAdmin", element.IsAdmin));
                    // The id is added last to match its position in the stored query. Moving it
                    // breaks the positional binding.
                    cmd.Parameters.Add(new OleDbParameter("paramId", element.DatabaseId));

                    // The affected-row count is not inspected. An id that matches no row finishes
                    // without an error.
                    cmd.ExecuteNonQuery();
                }
            }
            catch (OleDbException ex)
            {
                throw new DatabaseErrorException("OleDB Error", element, ex);
            }
        }

        /// <summary>
        /// Visits a ACDefaultLevel in order to be updated in the database.
        /// </summary>
        /// <param name="element">The element to be updated.</param>
        /// <exception cref="OleDbException">Error in the database, like a problem with the connection.</exception>
        /// <exception cref="DatabaseErrorException">The element's parent is null or the transaction is null.</exception>
        /// <exception cref="SavingNotSupportedException">The element's type is not supported to be saved.</exception>
        /// <exception cref="OperationNotSupportedException">The OleDb Connection is read-only.</exception>
        public override void VisitACDefaultLevel(ACDefaultLevel element)
        {
            Utilities.CheckInputAndInputParentType<IElement>(element);

            CheckTransaction();

            try
            {
                using (OleDbCommand cmd = new OleDbCommand("updQryACDefaultLevel", Connection, Transaction))
                {
                    cmd.CommandType = System.Data.CommandType.StoredProcedure;

                    // This query takes just two positional values, the level and then the id.
                    // Their order must match the stored query.
                    cmd.Parameters.Add(new OleDbParameter("paramACLevel", element.ACLevel));
                    cmd.Parameters.Add(new OleDbParameter("paramId", element.DatabaseId));

                    cmd.ExecuteNonQuery();
                }
            }
            catch (OleDbException ex)
            {
                throw new DatabaseErrorException("OleDB Error", element, ex);
            }
        }

        #endregion

        #region Substation

        /// <summary>
        /// Visits a StorageInfo in order to be updated.
        /// </summary>
        /// <param name="element">The element to be updated.</param>
        /// <exception cref="OleDbException">Error in the database, like a problem with the connection.</exception>
        /// <exception cref="DatabaseErrorException">The element's parent is null or the transaction is null.</exception>
        /// <exception cref="SavingNotSupportedException">The element's type is not supported to be saved.</exception>
        /// <exception cref="OperationNotSupportedException">The OleDb Connection is read-only.</exception>
        public override void VisitStorage(DataStorage element)
        {
            Utilities.CheckInputAndInputParentType<IElement>(element);
            // The storage entry is the only element here whose text is checked against file-system
            // restricted characters before saving.
            Utilities.CheckFileSystemRestrictedCharacters(element);

            CheckTransaction();

            try
            {
                using (OleDbCommand cmd = new OleDbCommand("updQryStorageInfo", Connection, Transaction))
                {
                    cmd.CommandType = System.Data.CommandType.StoredProcedure;

                    // Unlike the other updates, no id is passed to this query. The stored query is
                    // given no row key from this code.
                    cmd.Parameters.Add(new OleDbParameter("paramSecurityEnabled", element.SecurityEnabled));
                    cmd.Parameters.Add(new OleDbParameter("paramACLevel", element.ACLevel));
                    cmd.Parameters.Add(new OleDbParameter("paramName", element.Name));
                    cmd.Parameters.Add(new OleDbParameter("paramDescription", element.Description));
                    // The three reserved slots are filled with empty strings only to keep the
                    // positions of the parameters in line with the stored query. Removing one
                    // shifts every later value.
                    cmd.Parameters.Add(new OleDbParameter("paramReserved1", string.Empty));
                    cmd.Parameters.Add(new OleDbParameter("paramReserved2", string.Empty));
                    cmd.Parameters.Add(new OleDbParameter("paramReserved3", string.Empty));

                    cmd.ExecuteNonQuery();
                }
            }
            catch (OleDbException ex)
            {
                throw new DatabaseErrorException("OleDB Error", element, ex);
            }
        }

        /// <summary>
        /// Visits a SubStation in order to be updated.
        /// </summary>
        /// <param name="element">The element to be updated.</param>
        /// <exception cref="OleDbException">Error in the database, like a problem with the connection.</exception>
        /// <exception cref="DatabaseErrorException">The element's parent is null or the transaction is null.</exception>
        /// <exception cref="SavingNotSupportedException">The element's type is not supported to be saved.</exception>
        /// <exception cref="OperationNotSupportedException">The OleDb Connection is read-only.</exception>
        public override void VisitSubStation(DataSubStation element)
        {
            // Only the element itself is checked here, not its parent. A substation is saved
            // without a parent id.
            Utilities.CheckInput(element);

            CheckTransaction();

            try
            {
                using (OleDbCommand cmd = new OleDbCommand("updQrySubstation", Connection, Transaction))
                {
                    cmd.CommandType = System.Data.CommandType.StoredProcedure;

                    cmd.Parameters.Add(new OleDbParameter("paramName", element.Name));
                    cmd.Parameters.Add(new OleDbParameter("paramDescription", element.Description));
                    cmd.Parameters.Add(new OleDbParameter("paramACLevel", element.ACLevel));
                    cmd.Parameters.Add(new OleDbParameter("paramId", element.DatabaseId));

                    cmd.ExecuteNonQuery();
                }
            }
            catch (OleDbException ex)
            {
                throw new DatabaseErrorException("OleDB Error", element, ex);
            }
        }

        /// <summary>
        /// Visits a VoltageLevel in order to be updated.
        /// </summary>
        /// <param name="element">The element to be updated.</param>
        /// <exception cref="OleDbException">Error in the database, like a problem with the connection.</exception>
        /// <exception cref="DatabaseErrorException">The element's parent is null or the transaction is null.</exception>
        /// <exception cref="SavingNotSupportedException">The element's type is not supported to be saved.</exception>
        /// <exception cref="OperationNotSupportedException">The OleDb Connection is read-only.</exception>
        public override void VisitVoltageLevel(DataVoltageLevel element)
        {
            // The returned parent is typed as IDatabaseElement, so its DatabaseId can be written
            // as the owning substation.
            var parent = Utilities.CheckInputAndInputParentType<IDatabaseElement>(element);

            CheckTransaction();

            try
            {
                using (OleDbCommand cmd = new OleDbCommand("updQryVoltageLevel", Connection, Transaction))
                {
                    cmd.CommandType = System.Data.CommandType.StoredProcedure;

                    // The owning substation id comes first, ahead of the element's own fields.
                    // This allows a voltage level to be moved under another substation.
                    cmd.Parameters.Add(new OleDbParameter("paramSubstation", parent.DatabaseId));
                    cmd.Parameters.Add(new OleDbParameter("paramName", element.Name));
                    cmd.Parameters.Add(new OleDbParameter("paramDescription", element.Description));
                    cmd.Parameters.Add(new OleDbParameter("paramACLevel", element.ACLevel));
                    cmd.Parameters.Add(new OleDbParameter("paramId", element.DatabaseId));

                    cmd.ExecuteNonQuery();
                }
            }
            catch (OleDbException ex)
            {
                throw new DatabaseErrorException("OleDB Error", element, ex);
            }
        }

        /// <summary>
        /// Visits a Bay in order to be updated.
        /// </summary>
        /// <param name="element">The element to be updated.</param>
        /// <exception cref="OleDbException">Error in the database, like a problem with the connection.</exception>
        /// <exception cref="DatabaseErrorException">The element's parent is null or the transaction is null.</exception>
        /// <exception cref="SavingNotSupportedException">The element's type is not supported to be saved.</exception>
        /// <exception cref="OperationNotSupportedException">The OleDb Connection is read-only.</exception>
        public override void VisitBay(DataBay element)
        {
            // The parent type check guarantees that the cast of element.Parent below succeeds.
            Utilities.CheckInputAndInputParentType<IDatabaseElement>(element);

            CheckTransaction();

            try
            {
                using (OleDbCommand cmd = new OleDbCommand("updQryBay", Connection, Transaction))
                {
                    cmd.CommandType = System.Data.CommandType.StoredProcedure;

                    // The owning voltage level id is taken from the parent, so moving a bay to
                    // another voltage level is persisted by this update.
                    cmd.Parameters.Add(new OleDbParameter("paramVoltageLevel", ((IDatabaseElement)element.Parent).DatabaseId));
                    cmd.Parameters.Add(new OleDbParameter("paramName", element.Name));
                    cmd.Parameters.Add(new OleDbParameter("paramDescription", element.Description));
                    cmd.Parameters.Add(new OleDbParameter("paramACLevel", element.ACLevel));
                    cmd.Parameters.Add(new OleDbParameter("paramId", element.DatabaseId));

                    cmd.ExecuteNonQuery();
                }
            }
            catch (OleDbException ex)
            {
                throw new DatabaseErrorException("OleDB Error", element, ex);
            }
        }

        /// <summary>
        /// Visits a Device in order to be updated.
        /// </summary>
        /// <param name="element">The element to be updated.</param>
        /// <exception cref="OleDbException">Error in the database, like a problem with the connection.</exception>
        /// <exception cref="DatabaseErrorException">The element's parent is null or the transaction is null.</exception>
        /// <exception cref="SavingNotSupportedException">The element's type is not supported to be saved.</exception>
        /// <exception cref="OperationNotSupportedException">The OleDb Connection is read-only.</exception>
        public override void VisitDevice(DataDevice element)
        {
            // Only the element is checked because a device may hang under a substation, a voltage
            // level, a bay, or under none of them.
            Utilities.CheckInput(element);

            CheckTransaction();

            // -1 stands for no owner of that kind. Exactly one of the three ids receives the
            // parent's id, and the other two stay -1. For example, a device under a bay with id 7
            // is saved with substation -1, voltage level -1 and bay 7. A parent of another type,
            // or no parent, leaves all three at -1.
            long substationId = -1;
            long voltageLevelId = -1;
            long bayId = -1;

            var parentElement = element.Parent as IDatabaseElement;
            // A parent that is not an IDatabaseElement is treated the same as no parent.
            if (parentElement != null)
            {
                if (parentElement is DataSubStation)
                    substationId = parentElement.DatabaseId;
                else if (parentElement is DataVoltageLevel)
                    voltageLevelId = parentElement.DatabaseId;
                else if (parentElement is DataBay)
                    bayId = parentElement.DatabaseId;
            }

            try
            {
                using (OleDbCommand cmd = new OleDbCommand("updQryDevice", Connection, Transaction))
                {
                    cmd.CommandType = System.Data.CommandType.StoredProcedure;

                    // The three owner ids are passed in a fixed order (substation, voltage level,
                    // bay). This order must match the stored query.
                    cmd.Parameters.Add(new OleDbParameter("paramSubstation", substationId));
                    cmd.Parameters.Add(new OleDbParameter("paramVoltageLevel", voltageLevelId));
                    cmd.Parameters.Add(new OleDbParameter("paramBay", bayId));
                    cmd.Parameters.Add(new OleDbParameter("paramProtocolType", element.ProtocolType));
                    // The second argument of ShrinkToFit is the per-field length passed for that
                    // column, either 50 or 255 depending on the field. Keep these values in step
                    // with the column sizes when either changes.
                    cmd.Parameters.Add(new OleDbParameter("paramName", Utilities.ShrinkToFit(element.Name, 50)));
                    cmd.Parameters.Add(new OleDbParameter("paramDescription", Utilities.ShrinkToFit(element.Description, 255)));
                    cmd.Parameters.Add(new OleDbParameter("paramType", Utilities.ShrinkToFit(element.Type, 50)));
                    cmd.Parameters.Add(new OleDbParameter("paramModel", Utilities.ShrinkToFit(element.Model, 50)));
                    cmd.Parameters.Add(new OleDbParameter("paramModelID", Utilities.ShrinkToFit(element.ModelId, 50)));
                    cmd.Parameters.Add(new OleDbParameter("paramSerial", Utilities.ShrinkToFit(element.Serial, 50)));
                    cmd.Parameters.Add(new OleDbParameter("paramIsAssociated", element.IsAssociated));
                    cmd.Parameters.Add(new OleDbParameter("paramLanguage", Utilities.ShrinkToFit(element.Language, 50)));
                    cmd.Parameters.Add(new OleDbParameter("paramDataModel", Utilities.ShrinkToFit(element.DataModel, 255)));
                    cmd.Parameters.Add(new OleDbParameter("paramDevDescription", Utilities.ShrinkToFit(element.DeviceDescription, 50)));
                    cmd.Parameters.Add(new OleDbParameter("paramDevPlantReference", Utilities.ShrinkToFit(element.DevicePlantReference, 50)));
                    cmd.Parameters.Add(new OleDbParameter("paramACLevel", element.ACLevel));
                    cmd.Parameters.Add(new OleDbParameter("paramDevMinorSoftwareVersion", Utilities.ShrinkToFit(element.DeviceMinorSoftwareVersion, 255)));
                    cmd.Parameters.Add(new OleDbParameter("paramSclFileId", Utilities.ShrinkToFit(element.SclFileId, 255)));
                    cmd.Parameters.Add(new OleDbParameter("paramSclIedName", Utilities.ShrinkToFit(element.SclIedName, 255)));
                    cmd.Parameters.Add(new OleDbParameter("paramModelIssue", Utilities.ShrinkToFit(element.ModelIssue, 255)));
                    cmd.Parameters.Add(new OleDbParameter("paramIsTemplate", element.IsTemplate));
                    cmd.Parameters.Add(new OleDbParameter("paramIdTemplate", Utilities.ShrinkToFit(element.IdTemplate, 255)));
                    // The reserved slot is kept as an empty string so that the later parameters
                    // keep their positions.
                    cmd.Parameters.Add(new OleDbParameter("paramReserved3", string.Empty));
                    cmd.Parameters.Add(new OleDbParameter("paramExpectedDatamodelName", Utilities.ShrinkToFit(element.ExpectedDatamodelName, 50)));
                    cmd.Parameters.Add(new OleDbParameter("paramIec61850EditionMode", element.IEC61850EditionMode));
                    cmd.Parameters.Add(new OleDbParameter("paramIsS30Device", element.IsS30Device));
                    cmd.Parameters.Add(new OleDbParameter("paramSRSerial", Utilities.ShrinkToFit(element.SafeRepositorySerialNumber, 255)));
                    cmd.Parameters.Add(new OleDbParameter("paramSRReference", Utilities.ShrinkToFit(element.SafeRepositoryReference, 255)));

                    // These two fields follow the reserved slot and come before the id. New
                    // parameters must be inserted at the position the stored query expects, not
                    // simply appended after the id.
                    cmd.Parameters.Add(new OleDbParameter("paramExtendedModel", Utilities.ShrinkToFit(element.ExtendedModel, 255)));
                    cmd.Parameters.Add(new OleDbParameter("paramFullSoftwareVersion", Utilities.ShrinkToFit(element.FullSoftwareVersion, 255)));
                    cmd.Parameters.Add(new OleDbParameter("paramId", element.DatabaseId));

                    cmd.ExecuteNonQuery();
                }
            }
            catch (OleDbException ex)
            {
                throw new DatabaseErrorException("OleDB Error", element, ex);
            }
        }

        /// <summary>
        /// Visits a DevicePort in order to be updated.
        /// </summary>
        /// <param name="element">The element to be updated.</param>
        /// <exception cref="OleDbException">Error in the database, like a problem with the connection.</exception>
        /// <exception cref="DatabaseErrorException">The element's parent is null or the transaction is null.</exception>
        /// <exception cref="SavingNotSupportedException">The element's type is not supported to be saved.</exception>
        /// <exception cref="OperationNotSupportedException">The OleDb Connection is read-only.</exception>
        public override void VisitDevicePort(DataDevicePort element)
        {
            // The parent must be a database element because its id is stored as the owning device.
            var parent = Utilities.CheckInputAndInputParentType<IDatabaseElement>(element);

            CheckTransaction();

            try
            {
                using (OleDbCommand cmd = new OleDbCommand("updQryDevicePort", Connection, Transaction))
                {
                    cmd.CommandType = System.Data.CommandType.StoredProcedure;

                    // The owning device id comes first in the stored query.
                    cmd.Parameters.Add(new OleDbParameter("paramDevice", parent.DatabaseId));
                    cmd.Parameters.Add(new OleDbParameter("paramProtocolId", element.ProtocolType));
                    cmd.Parameters.Add(new OleDbParameter("paramDefault", element.IsDefault));
                    cmd.Parameters.Add(new OleDbParameter("paramId", element.DatabaseId));

                    cmd.ExecuteNonQuery();
                }
            }
            catch (OleDbException ex)
            {
                throw new DatabaseErrorException("OleDB Error", element, ex);
            }
        }

        /// <summary>
        /// Visits a DataFileFolder in order to be updated.
        /// </summary>
        /// <param name="element">The element to be updated.</param>
        /// <exception cref="OleDbException">Error in the database, like a problem with the connection.</exception>
        /// <exception cref="DatabaseErrorException">The element's parent is null or the transaction is null.</exception>
        /// <exception cref="SavingNotSupportedException">The element's type is not supported to be saved.</exception>
        /// <exception cref="OperationNotSupportedException">The OleDb Connection is read-only.</exception>
        public override void VisitFileFolder(DataFileFolder element)
        {
            // The parent is only required to be an IElement here, because a folder can sit under
            // several kinds of owner, including another folder.
            Utilities.CheckInputAndInputParentType<IElement>(element);

            CheckTransaction();

            try
            {
                // Every owner id starts at -1, meaning no owner of that kind. The code below sets
                // at most one of the four location ids, plus the parent folder id when the folder
                // is nested.
                long devicePortId = -1;
                long substationId = -1;
                long voltLevelId = -1;
                long bayId = -1;
                long parentDataFolderId = -1;

                // Keep in mind that the Parent can be a DataFileFolder, a DevicePort, a Bay, a
                // VoltageLevel or a Substation.
                var parentElement = element.Parent as IDatabaseElement;
                // A parent that is not an IDatabaseElement leaves every id at -1, which saves the
                // folder with no owner.
                if (parentElement != null)
                {
                    // For a nested folder, the parent folder id is stored and the location is
                    // resolved by walking up the ancestors.
                    if (parentElement is DataFileFolder)
                    {
                        parentDataFolderId = parentElement.DatabaseId;

                        // All four ancestor lookups run, but only the first one found in the order
                        // device port, bay, voltage level, substation is kept. For example, a
                        // folder inside a folder under a device port in a bay with id 3 is saved
                        // with the device port id and bay -1.
                        DataDevicePort parentDevicePort = parentElement.GetFirstParentByType<DataDevicePort>();
                        DataBay parentBay = parentElement.GetFirstParentByType<DataBay>();
                        DataVoltageLevel parentVoltageLevel = parentElement.GetFirstParentByType<DataVoltageLevel>();
                        DataSubStation parentSubstation = parentElement.GetFirstParentByType<DataSubStation>();

                        if (parentDevicePort != null)
                            devicePortId = parentDevicePort.DatabaseId;
                        else if (parentBay != null)
                            bayId = parentBay.DatabaseId;
                        else if (parentVoltageLevel != null)
                            voltLevelId = parentVoltageLevel.DatabaseId;
                        else if (parentSubstation != null)
                            substationId = parentSubstation.DatabaseId;
                    }
                    else
                    {
                        // For a folder placed directly under an owner, that owner's id is used,
                        // and the parent folder id stays -1.
                        if ((parentElement) is DataDevicePort)
                            devicePortId = parentElement.DatabaseId;
                        else if ((parentElement) is DataBay)
                            bayId = parentElement.DatabaseId;
                        else if ((parentElement) is DataVoltageLevel)
                            voltLevelId = parentElement.DatabaseId;
                        else if ((parentElement) is DataSubStation)
                            substationId = parentElement.DatabaseId;

                        parentDataFolderId = -1;
                    }
                }

                using (OleDbCommand cmd = new OleDbCommand("updQryFolder", Connection, Transaction))
                {
                    cmd.CommandType = System.Data.CommandType.StoredProcedure;

                    // Parameter order here differs from the variable order above (device port,
                    // parent folder, …, substation, voltage level, bay). It must follow the stored
                    // query's positions.
                    cmd.Parameters.Add(new OleDbParameter("paramDevicePort", devicePortId));
                    cmd.Parameters.Add(new OleDbParameter("paramParentFolder", parentDataFolderId));
                    cmd.Parameters.Add(new OleDbParameter("paramFolderType", element.FolderTypeId));
                    cmd.Parameters.Add(new OleDbParameter("paramFolderName", element.FolderName));
                    cmd.Parameters.Add(new OleDbParameter("paramIsActive", element.IsActive));
                    cmd.Parameters.Add(new OleDbParameter("paramACLevel", element.ACLevel));
                    cmd.Parameters.Add(new OleDbParameter("paramFilter", element.Filter));
                    cmd.Parameters.Add(new OleDbParameter("paramDescription", element.Description));
                    cmd.Parameters.Add(new OleDbParameter("paramSubstation", substationId));
                    cmd.Parameters.Add(new OleDbParameter("paramVoltageLevel", voltLevelId));
                    cmd.Parameters.Add(new OleDbParameter("paramBay", bayId));
                    cmd.Parameters.Add(new OleDbParameter("paramId", element.DatabaseId));

                    cmd.ExecuteNonQuery();
                }
            }
            catch (OleDbException ex)
            {
                throw new DatabaseErrorException("OleDB Error", element, ex);
            }
        }

        /// <summary>
        /// Visits a DataFile in order to be updated.
        /// </summary>
        /// <param name="element">The element to be updated.</param>
        /// <exception cref="OleDbException">Error in the database, like a problem with the connection.</exception>
        /// <exception cref="DatabaseErrorException">The element's parent is null or the transaction is null.</exception>
        /// <exception cref="SavingNotSupportedException">The element's type is not supported to be saved.</exception>
        /// <exception cref="OperationNotSupportedException">The OleDb Connection is read-only.</exception>
        public override void VisitFile(DataFile element)
        {
            // The parent's id is written as the owning folder, so a file moved to another folder
            // is persisted by this update.
            var parent = Utilities.CheckInputAndInputParentType<IDatabaseElement>(element);

            CheckTransaction();

            try
            {
                using (OleDbCommand cmd = new OleDbCommand("updQryFile", Connection, Transaction))
                {
                    cmd.CommandType = System.Data.CommandType.StoredProcedure;

                    cmd.Parameters.Add(new OleDbParameter("paramFolder", parent.DatabaseId));
                    cmd.Parameters.Add(new OleDbParameter("paramName", element.Name));
                    cmd.Parameters.Add(new OleDbParameter("paramDescription", element.Description));
                    cmd.Parameters.Add(new OleDbParameter("paramACLevel", element.ACLevel));
                    cmd.Parameters.Add(new OleDbParameter("paramOriginalName", element.OriginalName));
                    // Date and time are passed as separate parameters, each in its own position in
                    // the stored query.
                    cmd.Parameters.Add(new OleDbParameter("paramOriginalDate", element.OriginalDate));
                    cmd.Parameters.Add(new OleDbParameter("paramOriginalTime", element.OriginalTime));
                    cmd.Parameters.Add(new OleDbParameter("paramIsDefault", element.IsDefault));
                    cmd.Parameters.Add(new OleDbParameter("paramId", element.DatabaseId));

                    cmd.ExecuteNonQuery();
                }
            }
            catch (OleDbException ex)
            {
                throw new DatabaseErrorException("OleDB Error", element, ex);
            }
        }

        #endregion

        #region Connection

        /// <summary>
        /// Connection folders have no update query. Visiting one writes nothing, and the visit
        /// continues with the other elements.
        /// </summary>
        public override void VisitConnectionFolder(DataConnectionFolder element)
        { }

        /// <summary>
        /// Visits a DataSerialConnection in order to be updated.
        /// </summary>
        /// <param name="element">The element to be updated.</param>
        /// <exception cref="OleDbException">Error in the database, like a problem with the connection.</exception>
        /// <exception cref="DatabaseErrorException">The element's parent is null or the transaction is null.</exception>
        /// <exception cref="SavingNotSupportedException">The element's type is not supported to be saved.</exception>
        /// <exception cref="OperationNotSupportedException">The OleDb Connection is read-only.</exception>
        public override void VisitSerialConnection(DataSerialConnection element)
        {
            // The parent's id is stored as the owning device port of the connection.
            var parent = Utilities.CheckInputAndInputParentType<IDatabaseElement>(element);

            CheckTransaction();

            try
            {
                using (OleDbCommand cmd = new OleDbCommand("updQrySerialConnection", Connection, Transaction))
                {
                    cmd.CommandType = System.Data.CommandType.StoredProcedure;

                    // The owning device port id comes first for every connection type in this
                    // region.
                    cmd.Parameters.Add(new OleDbParameter("paramDevicePort", parent.DatabaseId));
                    cmd.Parameters.Add(new OleDbParameter("paramAddress", element.Address));
                    cmd.Parameters.Add(new OleDbParameter("paramBaudRate", element.BaudRate));
                    cmd.Parameters.Add(new OleDbParameter("paramBusyCount", element.BusyCount));
                    cmd.Parameters.Add(new OleDbParameter("paramBusyHoldoff", element.BusyHoldoff));
                    cmd.Parameters.Add(new OleDbParameter("paramDataLen", element.DataLen));
                    cmd.Parameters.Add(new OleDbParameter("paramDescription", element.Description));
                    cmd.Parameters.Add(new OleDbParameter("paramFraming", element.Framing));
                    cmd.Parameters.Add(new OleDbParameter("paramGlobalTransmit", element.GlobalTransmit));
                    cmd.Parameters.Add(new OleDbParameter("paramIsDefault", element.IsDefault));
                    cmd.Parameters.Add(new OleDbParameter("paramName", element.Name));
                    cmd.Parameters.Add(new OleDbParameter("paramParity", element.Parity));
                    cmd.Parameters.Add(new OleDbParameter("paramPassword", element.Password));
                    cmd.Parameters.Add(new OleDbParameter("paramPort", element.Port));
                    cmd.Parameters.Add(new OleDbParameter("paramResetResponse", element.ResetResponse));
                    cmd.Parameters.Add(new OleDbParameter("paramResponse", element.Response));
                    cmd.Parameters.Add(new OleDbParameter("paramStopBits", element.StopBits));
                    cmd.Parameters.Add(new OleDbParameter("paramTransmitDelay", element.TransmitDelay));
                    cmd.Parameters.Add(new OleDbParameter("paramTryCount", element.TryCount));
                    cmd.Parameters.Add(new OleDbParameter("paramActivateRTS", element.ActivateRTS));
                    cmd.Parameters.Add(new OleDbParameter("paramActivateRTSOnSend", element.ActivateRTSOnSend));
                    cmd.Parameters.Add(new OleDbParameter("paramActivateDTR", element.ActivateDTR));
                    cmd.Parameters.Add(new OleDbParameter("paramACLevel", element.ACLevel));
                    // The port type enum is passed as its integer value, so the stored number
                    // depends on the enum's numeric values. Renumbering the enum changes what is
                    // saved.
                    cmd.Parameters.Add(new OleDbParameter("paramPortType", (int)element.PortType));
                    // The reserved slots are empty strings that only hold their positions.
                    // Username and id follow them, so they must stay in place.
                    cmd.Parameters.Add(new OleDbParameter("paramReserved1", string.Empty));
                    cmd.Parameters.Add(new OleDbParameter("paramReserved2", string.Empty));
                    cmd.Parameters.Add(new OleDbParameter("paramReserved3", string.Empty));
                    cmd.Parameters.Add(new OleDbParameter("paramUsername", element.Username));
                    cmd.Parameters.Add(new OleDbParameter("paramId", element.DatabaseId));

                    cmd.ExecuteNonQuery();
                }
            }
            catch (OleDbException ex)
            {
                throw new DatabaseErrorException("OleDB Error", element, ex);
            }
        }

        /// <summary>
        /// Visits a DataEthernetConnection in order to be updated.
        /// </summary>
        /// <param name="element">The element to be updated.</param>
        /// <exception cref="OleDbException">Error in the database, like a problem with the connection.</exception>
        /// <exception cref="DatabaseErrorException">The element's parent is null or the transaction is null.</exception>
        /// <exception cref="SavingNotSupportedException">The element's type is not supported to be saved.</exception>
        /// <exception cref="OperationNotSupportedException">The OleDb Connection is read-only.</exception>
        public override void VisitEthernetConnection(DataEthernetConnection element)
        {
            var parent = Utilities.CheckInputAndInputParentType<IDatabaseElement>(element);

            CheckTransaction();

            try
            {
                using (OleDbCommand cmd = new OleDbCommand("updQryEthernetConnection", Connection, Transaction))
                {
                    cmd.CommandType = System.Data.CommandType.StoredProcedure;

                    // The owning device port id comes first for the Ethernet update as well.
                    cmd.Parameters.Add(new OleDbParameter("paramDevicePort", parent.DatabaseId));
                    cmd.Parameters.Add(new OleDbParameter("paramDeviceAddress", element.DeviceAddress));
                    cmd.Parameters.Add(new OleDbParameter("paramBus", element.Bus));
                    cmd.Parameters.Add(new OleDbParameter("paramBusyCount", element.BusyCount));
                    cmd.Parameters.Add(new OleDbParameter("paramBusyHoldoff", element.BusyHoldoff));
                    cmd.Parameters.Add(new OleDbParameter("paramDescription", element.Description));
                    cmd.Parameters.Add(new OleDbParameter("paramEthernetAddress", element.EthernetAddress));
                    cmd.Parameters.Add(new OleDbParameter("paramEthernetPort", element.EthernetPort));
                    cmd.Parameters.Add(new OleDbParameter("paramGlobalTransmit", element.GlobalTransmit));
                    cmd.Parameters.Add(new OleDbParameter("paramIsDefault", element.IsDefault));
                    cmd.Parameters.Add(new OleDbParameter("paramName", element.Name));
                    cmd.Parameters.Add(new OleDbParameter("paramPassword", element.Password));
                    cmd.Parameters.Add(new OleDbParameter("paramResetResponse", element.ResetResponse));
                    cmd.Parameters.Add(new OleDbParameter("paramResponse", element.Response));
                    cmd.Parameters.Add(new OleDbParameter("paramTransmitDelay", element.TransmitDelay));
                    cmd.Parameters.Add(new OleDbParameter("paramTryCount", element.TryCount));
                    cmd.Parameters.Add(new OleDbParameter("paramACLevel", element.ACLevel));
                    cmd.Parameters.Add(new OleDbParameter("paramUseFixedInPort", element.UseFixedIncomingPort));
                    cmd.Parameters.Add(new OleDbParameter("paramIsAttachedToBay", element.DeviceAttachedToBay));
                    // The port type is cast to int, so the stored value follows the enum's
                    // numbers.
                    cmd.Parameters.Add(new OleDbParameter("paramPortType", (int)element.PortType));
                    // The reserved slots sit between the port type and the id and are only
                    // placeholders for position.
                    cmd.Parameters.Add(new OleDbParameter("paramReserved1", string.Empty));
                    cmd.Parameters.Add(new OleDbParameter("paramReserved2", string.Empty));
                    cmd.Parameters.Add(new OleDbParameter("paramReserved3", string.Empty));
                    cmd.Parameters.Add(new OleDbParameter("paramId", element.DatabaseId));

                    cmd.ExecuteNonQuery();
                }
            }
            catch (OleDbException ex)
            {
                throw new DatabaseErrorException("OleDB Error", element, ex);
            }
        }

        /// <summary>
        /// Visits a DataModemConnection in order to be updated.
        /// </summary>
        /// <param name="element">The element to be updated.</param>
        /// <exception cref="OleDbException">Error in the database, like a problem with the connection.</exception>
        /// <exception cref="DatabaseErrorException">The element's parent is null or the transaction is null.</exception>
        /// <exception cref="SavingNotSupportedException">The element's type is not supported to be saved.</exception>
        /// <exception cref="OperationNotSupportedException">The OleDb Connection is read-only.</exception>
        public override void VisitModemConnection(DataModemConnection element)
        {
            var parent = Utilities.CheckInputAndInputParentType<IDatabaseElement>(element);

            CheckTransaction();

            try
            {
                using (OleDbCommand cmd = new OleDbCommand("updQryModemConnection", Connection, Transaction))
                {
                    cmd.CommandType = System.Data.CommandType.StoredProcedure;

                    // The owning device port id comes first for the modem update.
                    cmd.Parameters.Add(new OleDbParameter("paramDevicePort", parent.DatabaseId));
                    cmd.Parameters.Add(new OleDbParameter("paramBusyCount", element.BusyCount));
                    cmd.Parameters.Add(new OleDbParameter("paramBusyHoldoff", element.BusyHoldoff));
                    cmd.Parameters.Add(new OleDbParameter("paramDescription", element.Description));
                    cmd.Parameters.Add(new OleDbParameter("paramGlobalTransmit", element.GlobalTransmit));
                    cmd.Parameters.Add(new OleDbParameter("paramIsDefault", element.IsDefault));
                    cmd.Parameters.Add(new OleDbParameter("paramLineAddress", element.LineAddress));
                    cmd.Parameters.Add(new OleDbParameter("paramLocation", element.Location));
                    cmd.Parameters.Add(new OleDbParameter("paramModem", element.AvailableModem));
                    cmd.Parameters.Add(new OleDbParameter("paramName", element.Name));
                    cmd.Parameters.Add(new OleDbParameter("paramPassword", element.Password));
                    cmd.Parameters.Add(new OleDbParameter("paramPhoneNumber", element.PhoneNumber));
                    cmd.Parameters.Add(new OleDbParameter("paramAreaCode", element.AreaCode));
                    cmd.Parameters.Add(new OleDbParameter("paramCountryCode", element.CountryCode));
                    cmd.Parameters.Add(new OleDbParameter("paramResetResponse", element.ResetResponse));
                    cmd.Parameters.Add(new OleDbParameter("paramResponse", element.Response));
                    cmd.Parameters.Add(new OleDbParameter("paramTransmitDelay", element.TransmitDelay));
                    cmd.Parameters.Add(new OleDbParameter("paramTryCount", element.TryCount));
                    cmd.Parameters.Add(new OleDbParameter("paramACLevel", element.ACLevel));
                    cmd.Parameters.Add(new OleDbParameter("paramPortType", (int)element.PortType));
                    cmd.Parameters.Add(new OleDbParameter("paramUseCountryAndAreaCode", element.UseCountryAndAreaCode));
                    // The element's Address is sent in the relay address slot. This position must
                    // match the stored query regardless of the property name.
                    cmd.Parameters.Add(new OleDbParameter("paramRelayAddress", element.Address));
                    // Empty reserved slots keep the username and the id at their expected
                    // positions.
                    cmd.Parameters.Add(new OleDbParameter("paramReserved1", string.Empty));
                    cmd.Parameters.Add(new OleDbParameter("paramReserved2", string.Empty));
                    cmd.Parameters.Add(new OleDbParameter("paramReserved3", string.Empty));
                    cmd.Parameters.Add(new OleDbParameter("paramUsername", element.Username));
                    cmd.Parameters.Add(new OleDbParameter("paramId", element.DatabaseId));

                    cmd.ExecuteNonQuery();
                }
            }
            catch (OleDbException ex)
            {
                throw new DatabaseErrorException("OleDB Error", element, ex);
            }
        }
        /// <summary>
        /// Visits a DataParallelConnection in order to be updated.
        /// </summary>
        /// <param name="element">The element to be updated.</param>
        /// <exception cref="OleDbException">Error in the database, like a problem with the connection.</exception>
        /// <exception cref="DatabaseErrorException">The element's parent is null or the transaction is null.</exception>
        /// <exception cref="SavingNotSupportedException">The element's type is not supported to be saved.</exception>
        /// <exception cref="OperationNotSupportedException">The OleDb Connection is read-only.</exception>
        public override void VisitParallelConnection(DataParallelConnection element)
        {
            var parent = Utilities.CheckInputAndInputParentType<IDatabaseElement>(element);

            CheckTransaction();

            try
            {
                using (OleDbCommand cmd = new OleDbCommand("updQryParallelConnection", Connection, Transaction))
                {
                    cmd.CommandType = System.Data.CommandType.StoredProcedure;

                    // The owning device port id comes first for the parallel update.
                    cmd.Parameters.Add(new OleDbParameter("paramDevicePort", parent.DatabaseId));
                    cmd.Parameters.Add(new OleDbParameter("paramDescription", element.Description));
                    cmd.Parameters.Add(new OleDbParameter("paramIsDefault", element.IsDefault));
                    cmd.Parameters.Add(new OleDbParameter("paramName", element.Name));
                    cmd.Parameters.Add(new OleDbParameter("paramPassword", element.Password));
                    cmd.Parameters.Add(new OleDbParameter("paramPort", element.Port));
                    cmd.Parameters.Add(new OleDbParameter("paramTimeout", element.Timeout));
                    cmd.Parameters.Add(new OleDbParameter("paramACLevel", element.ACLevel));
                    // The port type is sent as its integer value.
                    cmd.Parameters.Add(new OleDbParameter("paramPortType", (int)element.PortType));
                    // The reserved slots are only position holders ahead of the id.
                    cmd.Parameters.Add(new OleDbParameter("paramReserved1", string.Empty));
                    cmd.Parameters.Add(new OleDbParameter("paramReserved2", string.Empty));
                    cmd.Parameters.Add(new OleDbParameter("paramReserved3", string.Empty));
                    cmd.Parameters.Add(new OleDbParameter("paramId", element.DatabaseId));

                    cmd.ExecuteNonQuery();
                }
            }
            catch (OleDbException ex)
            {
                throw new DatabaseErrorException("OleDB Error", element, ex);
            }
        }

        #endregion
    }
}
