/*
 * Loads a configuration model from an OLE DB database by running stored procedures and turning
 * each result row into a model element. Each Visit method runs inside the transaction that
 * CheckTransaction verifies. Its query is scoped by the database id of the element that
 * Utilities.CheckInputAndInputParentType returns, and the rows it builds go into that element's
 * Elements collection when IsCompatible accepts them. The typed getters map absent or NULL columns
 * to 0, false or null, so older files with fewer columns still load. OleDbException is wrapped in
 * DatabaseErrorException. Callers must visit parents before children, because child queries take
 * the parent's DatabaseId.
 */
using System;
using System.Data;
using System.Data.OleDb;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Data.Model.Configuration.Connection;
using Studio.Data.Model.Exceptions;
using Studio.Data.Model.Exceptions.DatabaseAdapter;
using Studio.Data.Model.Settings;

namespace Studio.Data.Library.Storage.DatabaseVisitors
{
	/// <summary>
	/// Read side of the database visitors: each override fills the model from the database rather
	/// than writing to it, using the Connection and Transaction held by AbstractVisitor.
	/// </summary>
	internal class SelectVisitor : AbstractVisitor
	{
		internal SelectVisitor(OleDbConnection connection) : base(connection) { }

		/// <summary>
		/// Scans the reader's columns in order and compares names with string.Equals, which is
		/// case-sensitive, so "Name" does not match "name"; this lets the getters below tolerate
		/// schemas that lack a column.
		/// </summary>
		private static bool ColumnExists(IDataReader reader, string columnName)
		{
			for (int i = 0; i < reader.FieldCount; i++)
			{
				if (reader.GetName(i).Equals(columnName))
				{
					return true;
				}
			}
			return false;
		}

		/// <summary>
		/// Returns 0 when the column is absent or NULL, so callers cannot tell a stored zero from a
		/// missing value; the ordinal is looked up twice and the scan in ColumnExists runs once per
		/// call.
		/// </summary>
		private static int GetDbInt32(OleDbDataReader reader, string fieldName)
		{
			if (ColumnExists(reader, fieldName) && !reader.IsDBNull(reader.GetOrdinal(fieldName)))
			{
				return reader.GetInt32(reader.GetOrdinal(fieldName));
			}
			return 0;
		}

		/// <summary>
		/// Returns null, not an empty string, for an absent or NULL column, which is why several
		/// callers later use string.IsNullOrEmpty.
		/// </summary>
		private static string GetDbString(OleDbDataReader reader, string fieldName)
		{
			if (ColumnExists(reader, fieldName) && !reader.IsDBNull(reader.GetOrdinal(fieldName)))
			{
				return reader.GetString(reader.GetOrdinal(fieldName));
			}
			return null;
		}

		/// <summary>
		/// Absent or NULL maps to false.
		/// </summary>
		private static bool GetDbBoolean(OleDbDataReader reader, string fieldName)
		{
			if (ColumnExists(reader, fieldName) && !reader.IsDBNull(reader.GetOrdinal(fieldName)))
			{
				return reader.GetBoolean(reader.GetOrdinal(fieldName));
			}
			return false;
		}

		/// <summary>
		/// Absent or NULL maps to 0; GetByte expects the column to hold a byte value, so another
		/// numeric type makes it throw.
		/// </summary>
		private static byte GetDbByte(OleDbDataReader reader, string fieldName)
		{
			if (ColumnExists(reader, fieldName) && !reader.IsDBNull(reader.GetOrdinal(fieldName)))
			{
				return reader.GetByte(reader.GetOrdinal(fieldName));
			}
			return 0;
		}

		/// <summary>
		/// Runs a stored procedure that takes one integer parameter and returns an open reader; the
		/// command is disposed once the reader is returned, so the caller owns the reader and must
		/// dispose it. The long value goes into a parameter typed as OleDbType.Integer.
		/// </summary>
		private OleDbDataReader ExecuteQueryWithParam(string qryName, string paramName, long paramValue)
		{
			using (OleDbCommand cmd = new OleDbCommand(qryName, Connection, Transaction))
			{
				cmd.CommandType = CommandType.StoredProcedure;
				cmd.Parameters.Add(paramName, OleDbType.Integer).Value = paramValue;
				return cmd.ExecuteReader();
			}
		}

		/// <summary>
		/// Two-parameter variant used by the folder queries; OLE DB binds parameters by position,
		/// so the order of the two Add calls must follow the procedure's parameter order.
		/// </summary>
		private OleDbDataReader ExecuteQueryWithParam(string qryName, string paramName1, long paramValue1, string paramName2,
			long paramValue2)
		{
			using (OleDbCommand cmd = new OleDbCommand(qryName, Connection, Transaction))
			{
				cmd.CommandType = CommandType.StoredProcedure;
				cmd.Parameters.Add(paramName1, OleDbType.Integer).Value = paramValue1;
				cmd.Parameters.Add(paramName2, OleDbType.Integer).Value = paramValue2;
				return cmd.ExecuteReader();
			}
		}

		#region Overrides of AbstractVisitor

		/// <summary>
		/// Reads every row of qryACUser into DataStorage.ACUsers; if the checked input is not a
		/// DataStorage, nothing is read and no error is raised.
		/// </summary>
		public override void VisitACUser(ACUser element)
		{
			IElement input = Utilities.CheckInputAndInputParentType<IElement>(element);
			CheckTransaction();
			DataStorage p = input as DataStorage;
			if (p != null)
			{
				try
				{
					using (OleDbCommand cmd = new OleDbCommand("qryACUser", Connection, Transaction))
					{
						cmd.CommandType = CommandType.StoredProcedure;

						using (OleDbDataReader reader = cmd.ExecuteReader())
						{
							while (reader.Read())
							{
								int id = GetDbInt32(reader, "id");
								string name = GetDbString(reader, "name");
								string description = GetDbString(reader, "description");

								// The new user gets element.Parent as its parent, while the list
								// it joins belongs to the storage object p.
								ACUser user = new ACUser(id, name, description, element.Parent)
								{
									//Global user parameters
									ACLevel = GetDbInt32(reader, "acLevel"),
									Login = GetDbString(reader, "login"),
									Password = GetDbString(reader, "password"),
									Lastname = GetDbString(reader, "lastname"),
									ExpiresEndTimeStamp = GetDbInt32(reader, "expiresEnd"),
									IsBuildIn = GetDbBoolean(reader, "isBuildIn"),
									ChPass = GetDbBoolean(reader, "chPass"),
									NoTimeLimit = GetDbBoolean(reader, "noTimeLimit"),
									IsBlocked = GetDbBoolean(reader, "isBlocked"),
									IsHidden = GetDbBoolean(reader, "isHidden"),
									IsAdmin = GetDbBoolean(reader, "isAdmin")
								};
								p.ACUsers.Add(user);
							}
						}
					}
				}
				catch (OleDbException ex)
				{
					// Only OLE DB failures are wrapped; any other exception, including one raised
					// by a getter, passes through unchanged.
					throw new DatabaseErrorException("OleDB Error", element.Parent, ex);
				}
			}
		}

		/// <summary>
		/// Same pattern as VisitACUser: rows from qryACDefaultLevel go into
		/// DataStorage.ACDefaultLevels, and any input that is not a DataStorage is skipped
		/// silently.
		/// </summary>
		public override void VisitACDefaultLevel(ACDefaultLevel element)
		{
			IElement input = Utilities.CheckInputAndInputParentType<IElement>(element);
			CheckTransaction();
			DataStorage storage = input as DataStorage;
			if (storage != null)
			{
				try
				{
					using (OleDbCommand cmd = new OleDbCommand("qryACDefaultLevel", Connection, Transaction))
					{
						cmd.CommandType = CommandType.StoredProcedure;

						using (OleDbDataReader reader = cmd.ExecuteReader())
						{
							while (reader.Read())
							{
								string name = null;
								string description = null;
								int id = GetDbInt32(reader, "id");
								name = GetDbString(reader, "name");
								description = GetDbString(reader, "description");

								ACDefaultLevel level = new ACDefaultLevel(id, name, description, element.Parent)
								{
									ACLevel = GetDbInt32(reader, "acLevel")
								};
								storage.ACDefaultLevels.Add(level);
							}
						}
					}
				}
				catch (OleDbException ex)
				{
					throw new DatabaseErrorException("OleDB Error", element.Parent, ex);
				}
			}
		}

		/// <summary>
		/// Copies storage-wide settings from the first row of qryStorageInfo onto the given element
		/// instead of creating children; when the query returns no rows, the element is left as it
		/// was.
		/// </summary>
		public override void VisitStorage(DataStorage element)
		{
			Utilities.CheckInput(element);
			CheckTransaction();
			try
			{
				using (OleDbCommand cmd = new OleDbCommand("qryStorageInfo", Connection, Transaction))
				{
					cmd.CommandType = CommandType.StoredProcedure;
					using (OleDbDataReader reader = cmd.ExecuteReader())
					{
						// Only one row is expected, so any further rows are ignored.
						if (reader.Read())
						{
							element.MinAppVersion = GetDbString(reader, "minAppVersion");
							element.SecurityEnabled = GetDbBoolean(reader, "securityEnabled");
							element.ACLevel = GetDbInt32(reader, "acLevel");

							// Both values start empty, so if the first read throws they stay empty
							// and the name check below leaves the element unchanged.
							string name = string.Empty, description = string.Empty;

							// GetDbString already gives null for a missing column, so in practice
							// this catch covers failures such as a column whose type GetString
							// cannot read; it swallows every exception type.
							try
							{
								// Remember, because before 7.5 version of StationScreen the Studio.stu didn't include
								// 'name' and 'description' fields in StorageInfo table (and we should open these files)
								// we should use try-catch here. Substation should have name, is we get exception
								// we should set name and description to default values - '' and ''.
								name = GetDbString(reader, "name");
								description = GetDbString(reader, "description");
							}
							catch {}

							// Name and description are applied only when a name was read, so files
							// without a name keep the name and description the element already had.
							if(!string.IsNullOrEmpty(name))
							{
								element.Name = name;
								element.Description = description;
							}
						}
					}
				}
			}
			catch (OleDbException ex)
			{
				throw new DatabaseErrorException("OleDB Error", element.Parent, ex);
			}
		}

		/// <summary>
		/// Creates a DataSubStation for every row of the parameterless qrySubstation, all parented
		/// to the checked input.
		/// </summary>
		public override void VisitSubStation(DataSubStation element)
		{
			IElement input = Utilities.CheckInputAndInputParentType<IElement>(element);
			CheckTransaction();
			try
			{
				using (OleDbCommand cmd = new OleDbCommand("qrySubstation", Connection, Transaction))
				{
					cmd.CommandType = CommandType.StoredProcedure;
					using (OleDbDataReader reader = cmd.ExecuteReader())
					{
						while (reader.Read())
						{
							int id = GetDbInt32(reader, "id");
							string name = GetDbString(reader, "name");
							string description = GetDbString(reader, "description");

							DataSubStation subStation = new DataSubStation(id, name, description, input);

							// The access level is assigned only to substations that are actually
							// added; a rejected one is dropped along with the value.
							if (input.Elements.IsCompatible(subStation))
							{
								subStation.ACLevel = GetDbInt32(reader, "acLevel");
								input.Elements.Add(subStation);
							}
						}
					}
				}
			}
			catch (OleDbException ex)
			{
				throw new DatabaseErrorException("OleDB Error", input, ex);
			}
		}

		/// <summary>
		/// Loads the voltage levels of one substation; the checked input supplies the substation
		/// id, so the substation must already have its DatabaseId.
		/// </summary>
		public override void VisitVoltageLevel(DataVoltageLevel element)
		{
			IDatabaseElement input = Utilities.CheckInputAndInputParentType<IDatabaseElement>(element);
			CheckTransaction();
			try
			{
				// Example: an input whose DatabaseId is 5 runs qryVoltageLevel with
				// paramSubstation = 5, and each returned row becomes a child of that input.
				using (OleDbDataReader reader = ExecuteQueryWithParam("qryVoltageLevel", "paramSubstation", input.DatabaseId))
				{
					while (reader.Read())
					{
						int id = GetDbInt32(reader, "id");
						string name = GetDbString(reader, "name");
						string description = GetDbString(reader, "description");

						DataVoltageLevel voltageLevel = new DataVoltageLevel(id, name, description, input);

						if (input.Elements.IsCompatible(voltageLevel))
						{
							voltageLevel.ACLevel = GetDbInt32(reader, "acLevel");
							input.Elements.Add(voltageLevel);
						}
					}
				}
			}
			catch (OleDbException ex)
			{
				throw new DatabaseErrorException("OleDB Error", input, ex);
			}
		}

		/// <summary>
		/// Loads the bays of one voltage level through qryBay, using the input's DatabaseId as
		/// paramVoltageLevel.
		/// </summary>
		public override void VisitBay(DataBay element)
		{
			IDatabaseElement input = Utilities.CheckInputAndInputParentType<IDatabaseElement>(element);
			CheckTransaction();
			try
			{
				using (OleDbDataReader reader = ExecuteQueryWithParam("qryBay", "paramVoltageLevel", input.DatabaseId))
				{
					while (reader.Read())
					{
						int id = GetDbInt32(reader, "id");
						string name = GetDbString(reader, "name");
						string description = GetDbString(reader, "description");

						DataBay bay = new DataBay(id, name, description, input);

						if (input.Elements.IsCompatible(bay))
						{
							bay.ACLevel = GetDbInt32(reader, "acLevel");
							input.Elements.Add(bay);
						}
					}
				}
			}
			catch (OleDbException ex)
			{
				throw new DatabaseErrorException("OleDB Error", element.Parent, ex);
			}
		}

		/// <summary>
		/// Loads the ports of one device; ports carry a protocol type and a default flag instead of
		/// a name and description, and no access level is read for them.
		/// </summary>
		public override void VisitDevicePort(DataDevicePort element)
		{
			IDatabaseElement input = Utilities.CheckInputAndInputParentType<IDatabaseElement>(element);
			CheckTransaction();
			try
			{
				using (OleDbDataReader reader = ExecuteQueryWithParam("qryDevicePort", "paramDevice", input.DatabaseId))
				{
					while (reader.Read())
					{
						int idType = -1;
						bool isDefault = false;
						int id = GetDbInt32(reader, "id");
						// The byte is widened to int; because the assignment always runs, the -1
						// above never survives, and an absent or NULL column yields 0.
						idType = GetDbByte(reader, "idProtocolType");
						isDefault = GetDbBoolean(reader, "default");

						DataDevicePort devicePort = new DataDevicePort(id, idType, isDefault, input);
						if (input.Elements.IsCompatible(devicePort))
						{
							input.Elements.Add(devicePort);
						}
					}
				}
			}
			catch (OleDbException ex)
			{
				throw new DatabaseErrorException("OleDB Error", input, ex);
			}
		}

		/// <summary>
		/// Loads devices under whichever container the checked input is; the reader is created in
		/// one of several branches, so it is released in the finally block rather than by a using
		/// statement.
		/// </summary>
		public override void VisitDevice(DataDevice element)
		{
			IElement input = Utilities.CheckInputAndInputParentType<IElement>(element);
			CheckTransaction();

			OleDbDataReader reader = null;
			try
			{
				// Type tests run in this order and pick the query and parameter name for that
				// container; each branch casts to reach DatabaseId.
				if (input is DataSubStation)
				{
					reader = ExecuteQueryWithParam("qryDeviceS", "paramSubstation", ((DataSubStation)input).DatabaseId);
				}
				else if (input is DataVoltageLevel)
				{
					reader = ExecuteQueryWithParam("qryDeviceV", "paramVoltageLevel", ((DataVoltageLevel)input).DatabaseId);
				}
				else if (input is DataBay)
				{
					reader = ExecuteQueryWithParam("qryDeviceB", "paramBay", ((DataBay)input).DatabaseId);
				}
				else if (input is DataStorage)
				{
					// Storage-level devices come from a parameterless query; the command is
					// disposed here, but the reader stays open until the finally block.
					using (OleDbCommand cmd = new OleDbCommand("qryDevice", Connection, Transaction))
					{
						cmd.CommandType = CommandType.StoredProcedure;
						reader = cmd.ExecuteReader();
					}
				}
				else
				{
					// Any other container is rejected; this exception is not an OleDbException, so
					// it is not wrapped, and the finally block still runs with reader null.
					throw new IncompatibleElementException(input, element);
				}

				while (reader.Read())
				{
					// Each initial value here is overwritten by the reads below, so an absent or
					// NULL column yields the getter's default (0, false or null), not these
					// values.
					int idType = -1;
					string name = null;
					string description = null;
					string type = null;
					string model = null;
					string modelID = string.Empty;
					string modelIssue = string.Empty;
					string language = null;
					string dataModel = null;
					string serial = null;
					bool isAssociated = false;
					string devDescription = null;
					string devPlantReference = null;
					string devMinorSoftwareVersion = null;
					string sclFileId = null;
					string sclIedName = null;
					bool isTemplate = false;
					string idTemplate = string.Empty;
					string reserved3 = string.Empty;
					string expectedDatamodelName = null;
					int iec61850EditionMode = (int)FileTransferMode.SpecificFileTransfer;
					bool isS30Dev = false;
					string safeRepSerial = string.Empty;
					string safeRepReference = string.Empty;
					string extendedModel = string.Empty;
					string fullSoftwareVersion = string.Empty;

					int id = GetDbInt32(reader, "id");
					idType = GetDbByte(reader, "idProtocolType");
					name = GetDbString(reader, "name");
					description = GetDbString(reader, "description");
					type = GetDbString(reader, "type");
					model = GetDbString(reader, "model");
					modelID = GetDbString(reader, "modelID");
					language = GetDbString(reader, "language");
					dataModel = GetDbString(reader, "dataModel");
					serial = GetDbString(reader, "serial");
					isAssociated = GetDbBoolean(reader, "isAssociated");
					devDescription = GetDbString(reader, "devDescription");
					devPlantReference = GetDbString(reader, "devPlantReference");
					devMinorSoftwareVersion = GetDbString(reader, "devMinorSoftwareVersion");
					sclFileId = GetDbString(reader, "sclFileId");
					sclIedName = GetDbString(reader, "sclIedName");
					modelIssue = GetDbString(reader, "modelIssue");
					isTemplate = GetDbBoolean(reader, "isTemplate");
					idTemplate = GetDbString(reader, "idTemplate");
					reserved3 = GetDbString(reader, "reserved3");
					expectedDatamodelName = GetDbString(reader, "expectedDatamodelName");
					iec61850EditionMode = GetDbInt32(reader, "iec61850EditionMode");
					isS30Dev = GetDbBoolean(reader, "isS30Device");
					safeRepSerial = GetDbString(reader, "safeRepSerial");
					safeRepReference = GetDbString(reader, "safeRepReference");
					extendedModel = GetDbString(reader, "extendedModel");
					fullSoftwareVersion = GetDbString(reader, "fullSoftwareVersion");

					// The template flags are set through the initializer because they are not
					// constructor arguments; the object is built before the compatibility check,
					// and only an accepted device gets its ACLevel and is added.
					DataDevice device = new DataDevice(id, idType, name, description, type, model, modelID, modelIssue, 
					language, dataModel, serial, devDescription,
						devPlantReference,
						devMinorSoftwareVersion, sclFileId, sclIedName, expectedDatamodelName, iec61850EditionMode,
						isS30Dev, safeRepSerial, safeRepReference, extendedModel, fullSoftwareVersion, input)
					{
						IsTemplate = isTemplate,
						IdTemplate = idTemplate
					};

					if (input.Elements.IsCompatible(device))
					{
						device.ACLevel = GetDbInt32(reader, "acLevel");
						input.Elements.Add(device);
					}
				}
			}
			catch (OleDbException ex)
			{
				throw new DatabaseErrorException("OleDB Error", input, ex);
			}
			finally
			{
				// Needed because the reader is not in a using block; null covers the case where no
				// query ran, for example after the IncompatibleElementException.
				if (reader != null)
				{
					reader.Dispose();
				}
			}
		}

		/// <summary>
		/// Loads every file folder under the checked input by walking its whole subtree, not just
		/// one level.
		/// </summary>
		public override void VisitFileFolder(DataFileFolder element)
		{
			IElement input = Utilities.CheckInputAndInputParentType<IElement>(element);
			CheckTransaction();
			ReadFileFoldersWithinElement(input);
		}

		/// <summary>
		/// Recursive worker: for a non-device element it picks the folder query that matches the
		/// element's position in the tree, adds the folders found as children, and then recurses
		/// into every child, including the folders it just added. This way nested folders load at
		/// any depth.
		/// </summary>
		private void ReadFileFoldersWithinElement(IElement element)
		{
			try
			{
				// Devices run no folder query of their own, but the loop below still recurses into
				// their children, such as ports.
				if (element != null && !(element is DataDevice))
				{
					long portID = -1;
					long subsID = -1;
					long vlevelID = -1;
					long bayID = -1;
					long idParentFolder = -1;

					IDatabaseElement dbe = element as IDatabaseElement;
					if (dbe != null)
					{
						// For a folder, the rows wanted are its subfolders, and the query is
						// scoped by the closest kind of container above it, taken in the fixed
						// order port, bay, voltage level, substation. Example: a folder with id 7
						// under a bay with id 3 and no port gives qryFolderB(paramBay = 3,
						// paramParentFolder = 7).
						if (dbe is DataFileFolder)
						{
							idParentFolder = dbe.DatabaseId;

							DataDevicePort devPort = dbe.GetFirstParentByType<DataDevicePort>();
							DataBay bay = dbe.GetFirstParentByType<DataBay>();
							DataVoltageLevel vLevel = dbe.GetFirstParentByType<DataVoltageLevel>();
							DataSubStation subS = dbe.GetFirstParentByType<DataSubStation>();

							if (devPort != null)
							{
								portID = devPort.DatabaseId;
							}
							else if (bay != null)
							{
								bayID = bay.DatabaseId;
							}
							else if (vLevel != null)
							{
								vlevelID = vLevel.DatabaseId;
							}
							else if (subS != null)
							{
								subsID = subS.DatabaseId;
							}
						}
						else
						{
							// For a container itself, only top-level folders are wanted, and these
							// are marked by a parent folder id of -1.
							if (element is DataDevicePort)
							{
								portID = dbe.DatabaseId;
							}
							else if (element is DataBay)
							{
								bayID = dbe.DatabaseId;
							}
							else if (element is DataVoltageLevel)
							{
								vlevelID = dbe.DatabaseId;
							}
							else if (element is DataSubStation)
							{
								subsID = dbe.DatabaseId;
							}
							idParentFolder = -1;
						}
					}

					OleDbDataReader reader;

					// -1 means no scope was set; if all four ids remain -1, which is the case for
					// an element that is not an IDatabaseElement, the storage-level query runs.
					if (portID != -1)
					{
						reader = ExecuteQueryWithParam("qryFolder", "paramDevicePort", portID, "paramParentFolder", idParentFolder);
					}
					else if (bayID != -1)
					{
						reader = ExecuteQueryWithParam("qryFolderB", "paramBay", bayID, "paramParentFolder", idParentFolder);
					}
					else if (vlevelID != -1)
					{
						reader = ExecuteQueryWithParam("qryFolderVL", "paramVoltageLevel", vlevelID, "paramParentFolder", idParentFolder);
					}
					else if (subsID != -1)
					{
						reader = ExecuteQueryWithParam("qryFolderSS", "paramSubstation", subsID, "paramParentFolder", idParentFolder);
					}
					else
					{
						reader = ExecuteQueryWithParam("qryFolderSt", "paramParentFolder", idParentFolder);
					}
					// Each branch above gives the caller an open reader, so the using block here
					// is what releases it.
					using (reader)
					{
						while (reader.Read())
						{
							string name = null;
							string folderName = null;
							string description = null;
							string filter = null;
							int idIconType = -1;
							bool isActive = true;
							int id = GetDbInt32(reader, "id");
							int idElementParent = GetDbInt32(reader, "idParentFolder");
							idIconType = GetDbInt32(reader, "idFolderType");
							folderName = GetDbString(reader, "folderName");
							isActive = GetDbBoolean(reader, "isActive");
							name = GetDbString(reader, "name");
							// User data folders keep their description in a separate column, so
							// the column read depends on the folder type read just above.
							if (idIconType == (int)FileFolderEnum.UserDataFolder)
							{
								description = GetDbString(reader, "udfDescription");
							}
							else
							{
								description = GetDbString(reader, "description");
							}
							filter = GetDbString(reader, "filter");

							DataFileFolder fileFolder = new DataFileFolder(id, idIconType, folderName, name, description, filter, isActive, element);

							if (element.Elements.IsCompatible(fileFolder))
							{
								fileFolder.ACLevel = GetDbInt32(reader, "acLevel");
								element.Elements.Add(fileFolder);
							}

						}
					}
				}
				// Count is read on every pass; the recursive calls add folders to the child, not
				// to this element, so the range stays fixed. The cast throws InvalidCastException,
				// which is not wrapped, for a child that is not an IDatabaseElement.
				for (int i = 0; i < element.Elements.Count; i++)
				{
					ReadFileFoldersWithinElement((IDatabaseElement)element.Elements[i]);
				}
				
			}
			catch (OleDbException ex)
			{
				throw new DatabaseErrorException("OleDB Error", element, ex);
			}
		}

		/// <summary>
		/// Loads the files of one folder through qryFile, using the input's DatabaseId as
		/// paramFolder.
		/// </summary>
		public override void VisitFile(DataFile element)
		{
			IDatabaseElement input = Utilities.CheckInputAndInputParentType<IDatabaseElement>(element);
			CheckTransaction();
			try
			{
				using (OleDbDataReader reader = ExecuteQueryWithParam("qryFile", "paramFolder", input.DatabaseId))
				{
					while (reader.Read())
					{
						string name = null;
						string description = null;
						int id = GetDbInt32(reader, "id");
						name = GetDbString(reader, "name");
						description = GetDbString(reader, "description");

						DataFile file = new DataFile(id, name, description, input);
						if (input.Elements.IsCompatible(file))
						{
							file.ACLevel = GetDbInt32(reader, "acLevel");
							input.Elements.Add(file);
						}
						// These properties are assigned whether or not the file was added, unlike
						// ACLevel above.
						file.OriginalName = GetDbString(reader, "originalName");
						file.OriginalDate = GetDbString(reader, "originalDate");
						file.OriginalTime = GetDbString(reader, "originalTime");
						file.IsDefault = GetDbBoolean(reader, "isDefault");
					}
				}
			}
			catch (OleDbException ex)
			{
				throw new DatabaseErrorException("OleDB Error", input, ex);
			}
		}

		/// <summary>
		/// Runs no query and checks no transaction: the connection folder is already built, and
		/// this only attaches it to its parent when the parent is an IDatabaseElement that accepts
		/// it.
		/// </summary>
		public override void VisitConnectionFolder(DataConnectionFolder element)
		{
			IDatabaseElement input;
			input = element.Parent as IDatabaseElement;
			if (input != null)
			{
				if (input.Elements.IsCompatible(element))
				{
					input.Elements.Add(element);
				}
			}

		}

		/// <summary>
		/// Loads the serial connections of a device port. The port is the parent or, when the
		/// parent is not an IDatabaseElement such as an intermediate folder, the grandparent; if
		/// neither qualifies, the method returns without reading anything.
		/// </summary>
		public override void VisitSerialConnection(DataSerialConnection element)
		{
			Utilities.CheckInput(element);
			CheckTransaction();
			IDatabaseElement input;
			input = element.Parent as IDatabaseElement;
			if (input == null)
			{
				input = element.Parent.Parent as IDatabaseElement;
			}
			if (input == null)
			{
				return;
			}

			try
			{
				using (OleDbDataReader reader = ExecuteQueryWithParam("qrySerialConnection", "paramDevicePort", input.DatabaseId))
				{
					while (reader.Read())
					{
						string name = null;
						string description = null;
						int id = -1;
						int portType = -1;
						id = GetDbInt32(reader, "id");
						name = GetDbString(reader, "name");
						description = GetDbString(reader, "description");
						portType = GetDbInt32(reader, "portType");

						DataSerialConnection serialConnection;
						// The portType column chooses which subclass is created: 10 and 12 map to
						// the two specialized classes shown, and any other value, including 0 from
						// an absent column, gives a plain DataSerialConnection.
						switch (portType)
						{
							case 10:
								serialConnection = new DataSerialExtPlatformConnection(id, name, description, input);
								break;
							case 12:
								serialConnection = new DataS30SerialConnection(id, name, description, input);
								break;
							default:
								serialConnection = new DataSerialConnection(id, name, description, input);
								break;
						}
						// Here compatibility is checked against, and the connection added to, the
						// resolved input; the Ethernet, modem and parallel visitors use
						// element.Parent.Elements instead.
						if (input.Elements.IsCompatible(serialConnection))
						{

							serialConnection.Address = GetDbInt32(reader, "relayAddress");
							serialConnection.BaudRate = GetDbInt32(reader, "baudRate");
							serialConnection.BusyCount = GetDbInt32(reader, "busyCount");
							serialConnection.BusyHoldoff = GetDbByte(reader, "busyHoldoff");
							serialConnection.DataLen = GetDbInt32(reader, "dataLength");
							serialConnection.Framing = GetDbByte(reader, "framing");
							serialConnection.GlobalTransmit = GetDbInt32(reader, "globalTransmit");
							serialConnection.IsDefault = GetDbBoolean(reader, "default");
							serialConnection.Parity = GetDbByte(reader, "parity");
							serialConnection.Password = GetDbString(reader, "passwd");
							serialConnection.Port = GetDbString(reader, "comPort");
							serialConnection.ResetResponse = GetDbInt32(reader, "resetResponse");
							serialConnection.Response = GetDbInt32(reader, "response");
							serialConnection.StopBits = GetDbInt32(reader, "stopBits");
							serialConnection.TransmitDelay = GetDbInt32(reader, "transmitDelay");
							serialConnection.TryCount = GetDbInt32(reader, "tryCount");
							serialConnection.ActivateRTS = GetDbBoolean(reader, "activateRTS");
							serialConnection.ActivateRTSOnSend = GetDbBoolean(reader, "activateRTSOnSend");
							serialConnection.ActivateDTR = GetDbBoolean(reader, "activateDTR");
							serialConnection.Username = GetDbString(reader, "username");
							serialConnection.ACLevel = GetDbInt32(reader, "acLevel");
							// The raw integer is cast to the enum without a range check, so a
							// value with no named member is kept as it is.
							serialConnection.PortType = (PortTypeEnum)GetDbInt32(reader, "portType");
							input.Elements.Add(serialConnection);
						}
					}
				}
			}
			catch (OleDbException ex)
			{
				throw new DatabaseErrorException("OleDB Error", input, ex);
			}
		}

		/// <summary>
		/// Loads Ethernet connections like VisitSerialConnection, resolving the owning port the
		/// same way, but it adds each connection to element.Parent. When the port came from the
		/// grandparent, that is the intermediate element and not the port.
		/// </summary>
		public override void VisitEthernetConnection(DataEthernetConnection element)
		{
			Utilities.CheckInput(element);
			CheckTransaction();
			IDatabaseElement input;
			input = element.Parent as IDatabaseElement;
			if (input == null)
			{
				input = element.Parent.Parent as IDatabaseElement;
			}
			if (input == null)
			{
				return;
			}
			try
			{
				using (OleDbDataReader reader = ExecuteQueryWithParam("qryEthernetConnection", "paramDevicePort", input.DatabaseId))
				{
					while (reader.Read())
					{
						string name = null;
						string description = null;
						int id = -1;
						id = GetDbInt32(reader, "id");
						name = GetDbString(reader, "name");
						description = GetDbString(reader, "description");
						DataEthernetConnection ethernetConnection;

						int portType = GetDbInt32(reader, "portType");
						// Only portType 11 selects the specialized class; every other value gives
						// a plain DataEthernetConnection.
						if (portType == 11)
						{
							ethernetConnection = new DataSFTPExtPlatformConnection(id, name, description, input);
						}
						else
						{
							ethernetConnection = new DataEthernetConnection(id, name, description, input);
						}
						// Settings are copied only for accepted connections, so a rejected one is
						// discarded without them.
						if (element.Parent.Elements.IsCompatible(ethernetConnection))
						{
							ethernetConnection.Bus = GetDbInt32(reader, "bus");
							ethernetConnection.BusyCount = GetDbInt32(reader, "busyCount");
							ethernetConnection.BusyHoldoff = GetDbByte(reader, "busyHoldoff");
							ethernetConnection.DeviceAddress = GetDbInt32(reader, "relayAddress");
							ethernetConnection.EthernetAddress = GetDbString(reader, "ip");
							ethernetConnection.EthernetPort = GetDbInt32(reader, "port");
							ethernetConnection.GlobalTransmit = GetDbInt32(reader, "globalTransmit");
							ethernetConnection.IsDefault = GetDbBoolean(reader, "default");
							ethernetConnection.Password = GetDbString(reader, "passwd");
							ethernetConnection.ResetResponse = GetDbInt32(reader, "resetResponse");
							ethernetConnection.Response = GetDbInt32(reader, "response");
							ethernetConnection.TransmitDelay = GetDbInt32(reader, "transmitDelay");
							ethernetConnection.TryCount = GetDbInt32(reader, "tryCount");
							ethernetConnection.ACLevel = GetDbInt32(reader, "acLevel");
							ethernetConnection.UseFixedIncomingPort = GetDbBoolean(reader, "useFixedInPort");
							ethernetConnection.DeviceAttachedToBay = GetDbBoolean(reader, "isAttachedToBay");
							ethernetConnection.PortType = (PortTypeEnum)GetDbInt32(reader, "portType");
							GetDbString(reader, "reserved1");
							GetDbString(reader, "reserved2");
							GetDbString(reader, "reserved3");
							element.Parent.Elements.Add(ethernetConnection);
						}
					}
				}
			}
			catch (OleDbException ex)
			{
				throw new DatabaseErrorException("OleDB Error", input, ex);
			}
		}

		/// <summary>
		/// Loads modem connections, resolving the port and the target collection the same way as
		/// VisitEthernetConnection; portType 13 selects the specialized class.
		/// </summary>
		public override void VisitModemConnection(DataModemConnection element)
		{
			Utilities.CheckInput(element);
			CheckTransaction();
			IDatabaseElement input;
			input = element.Parent as IDatabaseElement;
			if (input == null)
			{
				input = element.Parent.Parent as IDatabaseElement;
			}
			if (input == null)
			{
				return;
			}
			try
			{
				using (OleDbDataReader reader = ExecuteQueryWithParam("qryModemConnection", "paramDevicePort", input.DatabaseId))
				{
					while (reader.Read())
					{
						string name = null;
						string description = null;
						int id = -1;
						id = GetDbInt32(reader, "id");
						name = GetDbString(reader, "name");
						description = GetDbString(reader, "description");

						DataModemConnection modemConnection;
						// The portType column is read twice, here to pick the class and again at
						// the end to set PortType.
						if (GetDbInt32(reader, "portType") == 13)
						{
							modemConnection = new DataS30ModemConnection(id, name, description, input);
						}
						else
						{
							modemConnection = new DataModemConnection(id, name, description, input);
						}
						if (element.Parent.Elements.IsCompatible(modemConnection))
						{
							modemConnection.BusyCount = GetDbInt32(reader, "busyCount");
							modemConnection.BusyHoldoff = GetDbByte(reader, "busyHoldoff");
							modemConnection.GlobalTransmit = GetDbInt32(reader, "globalTransmit");
							modemConnection.IsDefault = GetDbBoolean(reader, "default");
							modemConnection.LineAddress = GetDbString(reader, "lineAddress");
							modemConnection.Location = GetDbString(reader, "location");
							modemConnection.AvailableModem = GetDbString(reader, "modem");
							modemConnection.Password = GetDbString(reader, "passwd");
							modemConnection.PhoneNumber = GetDbString(reader, "phoneNumber");
							modemConnection.AreaCode = GetDbString(reader, "areaCode");
							modemConnection.CountryCode = GetDbString(reader, "countryCode");
							modemConnection.ResetResponse = GetDbInt32(reader, "resetResponse");
							modemConnection.Response = GetDbInt32(reader, "response");
							modemConnection.TransmitDelay = GetDbInt32(reader, "transmitDelay");
							modemConnection.TryCount = GetDbInt32(reader, "tryCount");
							modemConnection.UseCountryAndAreaCode = GetDbBoolean(reader, "useCountryAndAreaCode");
							modemConnection.Address = GetDbInt32(reader, "relayAddress");
							modemConnection.Username = GetDbString(reader, "username");
							modemConnection.ACLevel = GetDbInt32(reader, "acLevel");
							modemConnection.PortType = (PortTypeEnum)GetDbInt32(reader, "portType");
							GetDbString(reader, "reserved1");
							GetDbString(reader, "reserved2");
							GetDbString(reader, "reserved3");
							element.Parent.Elements.Add(modemConnection);
						}
					}
				}
			}
			catch (OleDbException ex)
			{
				throw new DatabaseErrorException("OleDB Error", input, ex);
			}
		}

		/// <summary>
		/// Loads parallel connections with the same port resolution as VisitEthernetConnection;
		/// there is only one class here, so portType is stored but not used to choose a subclass.
		/// </summary>
		public override void VisitParallelConnection(DataParallelConnection element)
		{
			Utilities.CheckInput(element);
			CheckTransaction();
			IDatabaseElement input;
			input = element.Parent as IDatabaseElement;
			if (input == null)
			{
				input = element.Parent.Parent as IDatabaseElement;
			}
			if (input == null)
			{
				return;
			}
			try
			{
				using (OleDbDataReader reader = ExecuteQueryWithParam("qryParallelConnection", "paramDevicePort", input.DatabaseId))
				{
					while (reader.Read())
					{
						string name = null;
						string description = null;
						int id = GetDbInt32(reader, "id");
						name = GetDbString(reader, "name");
						description = GetDbString(reader, "description");

						DataParallelConnection parallelConnection = new DataParallelConnection(id, name, description, input);
						// The port value is read as a byte, so its column must hold a byte-sized
						// type for GetByte to succeed.
						if (element.Parent.Elements.IsCompatible(parallelConnection))
						{
							parallelConnection.IsDefault = GetDbBoolean(reader, "default");
							parallelConnection.Password = GetDbString(reader, "password");
							parallelConnection.Port = GetDbByte(reader, "port");
							parallelConnection.Timeout = GetDbInt32(reader, "timeout");
							parallelConnection.ACLevel = GetDbInt32(reader, "acLevel");
							parallelConnection.PortType = (PortTypeEnum)GetDbInt32(reader, "portType");
							GetDbString(reader, "reserved1");
							GetDbString(reader, "reserved2");
							GetDbString(reader, "reserved3");
							element.Parent.Elements.Add(parallelConnection);
						}
					}
				}
			}
			catch (OleDbException ex)
			{
				throw new DatabaseErrorException("OleDB Error", input, ex);
			}
		}

		#endregion
	}
}
