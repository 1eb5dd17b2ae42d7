/*
 * Represents a PSL file on disk and moves it between disk and a relay through a file-operations
 * interface and connection parameters that are static, shared by all instances, and either
 * assigned from outside or rebuilt on demand. Read checks the file through that interface and then
 * parses its Unicode text header for the model, the secondary model list and the version.
 * CheckModelMatch reuses the same parser and wildcard-compares the models against a device.
 * Download and Upload hold one static lock, refresh the interface, and choose a relay call by port
 * type, passing this instance's group, CRC and reference values. Results use 0 for success and
 * negative values for failure.
 */
using System;
using System.ComponentModel;
using System.Runtime.ExceptionServices;
using System.Threading;

namespace Studio.Data.Driver.Courier
{
	public class ACourierPSLFile : Studio.Data.Driver.File.AFileTyped
	{
		/// <summary>
		/// File-operations interface shared by every instance; Read, Download and Upload fail with
		/// a negative result while it is null, and ReCreateCOMStaf may replace or clear it.
		/// </summary>
		public static Studio.Data.Model.IPSLEdFileOpsEx2 mPSLEdFileOpsEx2 = null;

		/// <summary>
		/// Connection settings shared by every instance; Download and Upload read every transfer
		/// argument from here and return -1 while it is null.
		/// </summary>
		public static Studio.Data.Model.IConnectionParameters mConnParameters = null;

		/// <summary>
		/// Static lock object, so Download and Upload calls from any instance on any thread run one
		/// at a time against the shared interface.
		/// </summary>
		private static System.Object m_oMonitoredObject = new System.Object();

		private string m_strReferenceID;

		/// <summary>
		/// Set by Read from the header's VERSION line, packed as major in the high byte plus minor
		/// (see ReadPSLFile).
		/// </summary>
		private int m_intVersion;

		/// <summary>
		/// Kept 1-based here; PSLGroupID subtracts one before the value is sent to the relay.
		/// </summary>
		private int m_intGroupID;

		/// <summary>
		/// Stored in this class's numbering; PSLCRCMap translates it before each transfer.
		/// </summary>
		private int m_intCrcType;

		private int mDomain;

		/// <summary>
		/// ReadOnly only affects designer or property-grid editing from System.ComponentModel; code
		/// can still use the public setter.
		/// </summary>
		[ReadOnly(true)]
		public string ReferenceID
		{
			get
			{
				return m_strReferenceID;
			}
			set
			{
				m_strReferenceID = value;
			}
		}

		[ReadOnly(true)]
		public int Version
		{
			get
			{
				return m_intVersion;
			}
			set
			{
				m_intVersion = value;
			}
		}

		[ReadOnly(true)]
		public int GroupID
		{
			get
			{
				return m_intGroupID;
			}
			set
			{
				m_intGroupID = value;
			}
		}

		[ReadOnly(true)]
		public int CrcType
		{
			get
			{
				return m_intCrcType;
			}
			set
			{
				m_intCrcType = value;
			}
		}

		/// <summary>
		/// Sets neutral defaults: empty name, path and reference, version 0, CRC type 0, domain 0,
		/// and group 1, which PSLGroupID turns into relay group 0.
		/// </summary>
		public ACourierPSLFile() : base()
		{
			bool initialized = false;
			try
			{
				FileName = string.Empty;
				FilePath = string.Empty;
				Version = 0;
				GroupID = 1;
				CrcType = 0;
				ReferenceID = string.Empty;
				Domain = 0;
				initialized = true;
			}
			finally
			{
				// If any setter above throws, the base is disposed before the exception leaves the
				// constructor, so a half-built object releases what the base acquired.
				if (!initialized)
				{
					base.Dispose(true);
				}
			}
		}

		private void ReleaseResources()
		{
		}

		/// <summary>
		/// Maps a domain number to a label prefixed with that number, e.g. 1 gives "1 PSL Config";
		/// domains 5 and 7 share one label, and 2, 3, 4, 6 or any other value give null.
		/// </summary>
		public string GetDomainString(int domain)
		{
			string text;
			string result;
			result = (text = null);
			switch (domain)
			{
				case 0:
					text = "PSL Settings";
					break;
				case 1:
					text = "PSL Config";
					break;
				case 2:
					break;
				case 3:
					break;
				case 4:
					break;
				case 5:
				case 7:
					text = "IED Config.";
					break;
				case 6:
					break;
			}
			if (!string.IsNullOrEmpty(text))
			{
				// The "d" format writes the integer in plain decimal, so the label always starts
				// with the domain number followed by one space.
				result = string.Format(
					"{0:d} {1}",
					domain,
					text);
			}
			return result;
		}

		/// <summary>
		/// Labels a subdomain within a domain; the prefix is the 0-based subdomain number, while
		/// the group text is 1-based, so (0, 2) gives "2 PSL Setting Grp3".
		/// </summary>
		public string GetSubdomainString(int domain, int subdomain)
		{
			string text;
			string result;
			result = (text = null);
			switch (domain)
			{
				case 0:
					switch (subdomain)
					{
						case 0:
							text = "PSL Setting Grp1";
							break;
						case 1:
							text = "PSL Setting Grp2";
							break;
						case 2:
							text = "PSL Setting Grp3";
							break;
						case 3:
							text = "PSL Setting Grp4";
							break;
					}
					break;
				case 1:
					switch (subdomain)
					{
						case 0:
							text = "PSL Config Grp1";
							break;
						case 1:
							text = "PSL Config Grp2";
							break;
						case 2:
							text = "PSL Config Grp3";
							break;
						case 3:
							text = "PSL Config Grp4";
							break;
					}
					break;
				case 2:
					break;
				case 3:
					break;
				case 4:
					break;
				case 5:
				case 7:
					switch (subdomain)
					{
						case 0:
							text = "IED conf. Active";
							break;
						case 1:
							text = "IED conf.inact.";
							break;
					}
					break;
				case 6:
					break;
			}
			if (!string.IsNullOrEmpty(text))
			{
				// Reached only when both numbers matched a case above; any other pair, including
				// domains 2, 3, 4 and 6, returns null.
				result = string.Format(
						"{0:d} {1}",
						subdomain,
						text);
			}
			return result;
		}

		/// <summary>
		/// Returns -100 when no file-operations interface is set, -1 when the file fails the
		/// validity check or an exception occurs, otherwise the parser's 0 or -1.
		/// </summary>
		public override int Read()
		{
			int result;
			string pslPath = System.IO.Path.Combine(
				FilePath,
				FileName);
			System.Diagnostics.Debug.WriteLine(
				string.Concat("Studio::Data::Driver::Courier::ACourierPSLFile::Read(): ", pslPath));
			try
			{
				string modelNumber = string.Empty;
				string s1ModelNumber = string.Empty;
				ushort version = 0;
				// Read does not call ReCreateCOMStaf, so it relies on the interface already being
				// assigned.
				if (Driver.Courier.ACourierPSLFile.mPSLEdFileOpsEx2 == null)
				{
					result = -100;
					return result;
				}
				bool beopened = false;
				// The interface reports validity through the ref flag rather than a return value;
				// only a true flag lets parsing go ahead.
				Driver.Courier.ACourierPSLFile.mPSLEdFileOpsEx2.CheckFileValidity(
					pslPath,
					ref beopened);
				if (!beopened)
				{
					System.Diagnostics.Debug.WriteLine(
						string.Concat("Studio::Data::Driver::Courier::ACourierPSLFile::Read(): ", "mPSLEdFileOpsEx2::CheckFileValidity(): PSL file is invalid"));
					result = -1;
					return result;
				}
				int readResult = this.ReadPSLFile(
					pslPath,
					ref modelNumber,
					ref s1ModelNumber,
					ref version);
				if (readResult < 0)
				{
					System.Diagnostics.Debug.WriteLine(
						string.Concat("Studio::Data::Driver::Courier::ACourierPSLFile::Read(): ", "ACourierPSLFile::ReadPSLFile() failed"));
				}
				else
				{
					// Version changes only when parsing succeeds; a header without a VERSION line
					// yields 0 here.
					Version = (int)version;
					System.Diagnostics.Debug.WriteLine(
						string.Concat("Studio::Data::Driver::Courier::ACourierPSLFile::Read(): ", "Operation success."));
				}
				result = readResult;
				return result;
			}
			catch (System.Exception ex)
			{
				System.Diagnostics.Debug.WriteLine(
					string.Concat("Studio::Data::Driver::Courier::ACourierPSLFile::Read(): ", ex.Message));
				result = -1;
			}
			return result;
		}

		/// <summary>
		/// Writing is not supported by this type and always reports failure.
		/// </summary>
		public override int Write()
		{
			return -1;
		}

		/// <summary>
		/// A new PSL file of the file's model, made by the settings bridge. Returns 0 when made,
		/// otherwise -1.
		/// </summary>
		public unsafe int Create()
		{
			// Both strings are pinned so their character pointers stay valid for the native call;
			// the third argument is passed as a null pointer.
			fixed (char* pFilePath = FullFileName)
			fixed (char* pModelNumber = Model)
			{
				return ACourierFileDll.CFWCreatePslFile(pFilePath, pModelNumber, null) == 0 ? 0 : -1;
			}
		}

		/// <summary>
		/// Receives the file from the relay into FilePath/FileName; returns 0 when the relay call
		/// completes without an exception, and -1 for missing settings, an unknown port type or any
		/// exception.
		/// </summary>
		public override int Download()
		{
			string pslPath = null;
			System.Exception ex = null;
			try
			{
				try
				{
					// The lock covers the interface refresh and the transfer, and the outer
					// finally releases it on every return path, including the early returns below.
					Monitor.Enter(Driver.Courier.ACourierPSLFile.m_oMonitoredObject);
					pslPath = System.IO.Path.Combine(
						FilePath,
						FileName);
					System.Diagnostics.Debug.Assert(!string.IsNullOrEmpty(pslPath));
					System.Diagnostics.Debug.WriteLine(
						string.Concat("Studio::Data::Driver::Courier::ACourierPSLFile::Download(): ", pslPath));
					// Closes any connection left open by a previous transfer and may rebuild the
					// interface, so the null checks that follow must come after this call.
					this.ReCreateCOMStaf();
					if (Driver.Courier.ACourierPSLFile.mConnParameters == null)
					{
						return -1;
					}
					if (Driver.Courier.ACourierPSLFile.mPSLEdFileOpsEx2 == null)
					{
						return -1;
					}
					// Port types 1–4 and 6–8 share one call shape, differing only in the
					// eighteenth argument (0 versus 2); any other port type returns -1 without
					// contacting the relay.
					switch (Driver.Courier.ACourierPSLFile.mConnParameters.PortType)
					{
						case 1:
						case 2:
						case 3:
						case 4:
							{
								// The trace repeats every argument of the call below except the
								// password, which it writes as "****".
								System.Diagnostics.Debug.WriteLine(
									string.Format(
										"ReceiveFileFromRelay({0},{1},{2},{3},{4},{5},{6},{7},{8},{9},{10},{11},{12},{13},{14},{15},{16},{17},{18},{19},{20},{21},{22},{23},{24},{25},{26},{27},{28})",
										new object[]
										{
											pslPath,
											"****",
											Driver.Courier.ACourierPSLFile.mConnParameters.DeviceAddress,
											this.PSLGroupID(),
											this.PSLCRCMap(),
											this.KeepConn(),
											Driver.Courier.ACourierPSLFile.mConnParameters.FixedComPort,
											Driver.Courier.ACourierPSLFile.mConnParameters.BaudRate,
											Driver.Courier.ACourierPSLFile.mConnParameters.Framing,
											Driver.Courier.ACourierPSLFile.mConnParameters.ParityCourierPSL,
											Driver.Courier.ACourierPSLFile.mConnParameters.BusyCount,
											Driver.Courier.ACourierPSLFile.mConnParameters.BusyHoldOff,
											Driver.Courier.ACourierPSLFile.mConnParameters.GlobalTransmitTime,
											Driver.Courier.ACourierPSLFile.mConnParameters.ResetResponse,
											Driver.Courier.ACourierPSLFile.mConnParameters.ResponseTime,
											Driver.Courier.ACourierPSLFile.mConnParameters.TransmitDelayTime,
											Driver.Courier.ACourierPSLFile.mConnParameters.TryCount,
											0,
											string.Empty,
											0,
											string.Empty,
											0,
											string.Empty,
											string.Empty,
											string.Empty,
											Driver.Courier.ACourierPSLFile.mConnParameters.IPAddress,
											Driver.Courier.ACourierPSLFile.mConnParameters.BayAddres,
											Driver.Courier.ACourierPSLFile.mConnParameters.UseFixedIncomingTCPPort ? 1 : 0,
											Driver.Courier.ACourierPSLFile.mConnParameters.FixedIncomingPort
										}));
								Driver.Courier.ACourierPSLFile.mPSLEdFileOpsEx2.ReceiveFileFromRelay(
									pslPath,
									Driver.Courier.ACourierPSLFile.mConnParameters.Password,
									Driver.Courier.ACourierPSLFile.mConnParameters.DeviceAddress,
									this.PSLGroupID(),
									this.PSLCRCMap(),
									this.KeepConn(),
									Driver.Courier.ACourierPSLFile.mConnParameters.FixedComPort,
									Driver.Courier.ACourierPSLFile.mConnParameters.BaudRate,
									Driver.Courier.ACourierPSLFile.mConnParameters.Framing,
									Driver.Courier.ACourierPSLFile.mConnParameters.ParityCourierPSL,
									Driver.Courier.ACourierPSLFile.mConnParameters.BusyCount,
									Driver.Courier.ACourierPSLFile.mConnParameters.BusyHoldOff,
									Driver.Courier.ACourierPSLFile.mConnParameters.GlobalTransmitTime,
									Driver.Courier.ACourierPSLFile.mConnParameters.ResetResponse,
									Driver.Courier.ACourierPSLFile.mConnParameters.ResponseTime,
									Driver.Courier.ACourierPSLFile.mConnParameters.TransmitDelayTime,
									Driver.Courier.ACourierPSLFile.mConnParameters.TryCount,
									0,
									string.Empty,
									0,
									string.Empty,
									0,
									string.Empty,
									string.Empty,
									string.Empty,
									Driver.Courier.ACourierPSLFile.mConnParameters.IPAddress,
									Driver.Courier.ACourierPSLFile.mConnParameters.BayAddres,
									Driver.Courier.ACourierPSLFile.mConnParameters.UseFixedIncomingTCPPort ? 1 : 0,
									Driver.Courier.ACourierPSLFile.mConnParameters.FixedIncomingPort);
								break;
							}
						case 8:
						case 6:
						case 7:
							// Same trace and call as the first branch, with 2 in place of 0 in the
							// eighteenth position.
							System.Diagnostics.Debug.WriteLine(
								string.Format(
									"ReceiveFileFromRelay({0},{1},{2},{3},{4},{5},{6},{7},{8},{9},{10},{11},{12},{13},{14},{15},{16},{17},{18},{19},{20},{21},{22},{23},{24},{25},{26},{27},{28})",
									new object[]
									{
										pslPath,
										"****",
										Driver.Courier.ACourierPSLFile.mConnParameters.DeviceAddress,
										this.PSLGroupID(),
										this.PSLCRCMap(),
										this.KeepConn(),
										Driver.Courier.ACourierPSLFile.mConnParameters.FixedComPort,
										Driver.Courier.ACourierPSLFile.mConnParameters.BaudRate,
										Driver.Courier.ACourierPSLFile.mConnParameters.Framing,
										Driver.Courier.ACourierPSLFile.mConnParameters.ParityCourierPSL,
										Driver.Courier.ACourierPSLFile.mConnParameters.BusyCount,
										Driver.Courier.ACourierPSLFile.mConnParameters.BusyHoldOff,
										Driver.Courier.ACourierPSLFile.mConnParameters.GlobalTransmitTime,
										Driver.Courier.ACourierPSLFile.mConnParameters.ResetResponse,
										Driver.Courier.ACourierPSLFile.mConnParameters.ResponseTime,
										Driver.Courier.ACourierPSLFile.mConnParameters.TransmitDelayTime,
										Driver.Courier.ACourierPSLFile.mConnParameters.TryCount,
										2,
										string.Empty,
										0,
										string.Empty,
										0,
										string.Empty,
										string.Empty,
										string.Empty,
										Driver.Courier.ACourierPSLFile.mConnParameters.IPAddress,
										Driver.Courier.ACourierPSLFile.mConnParameters.BayAddres,
										Driver.Courier.ACourierPSLFile.mConnParameters.UseFixedIncomingTCPPort ? 1 : 0,
										Driver.Courier.ACourierPSLFile.mConnParameters.FixedIncomingPort
									}));
							Driver.Courier.ACourierPSLFile.mPSLEdFileOpsEx2.ReceiveFileFromRelay(
								pslPath,
								Driver.Courier.ACourierPSLFile.mConnParameters.Password,
								Driver.Courier.ACourierPSLFile.mConnParameters.DeviceAddress,
								this.PSLGroupID(),
								this.PSLCRCMap(),
								this.KeepConn(),
								Driver.Courier.ACourierPSLFile.mConnParameters.FixedComPort,
								Driver.Courier.ACourierPSLFile.mConnParameters.BaudRate,
								Driver.Courier.ACourierPSLFile.mConnParameters.Framing,
								Driver.Courier.ACourierPSLFile.mConnParameters.ParityCourierPSL,
								Driver.Courier.ACourierPSLFile.mConnParameters.BusyCount,
								Driver.Courier.ACourierPSLFile.mConnParameters.BusyHoldOff,
								Driver.Courier.ACourierPSLFile.mConnParameters.GlobalTransmitTime,
								Driver.Courier.ACourierPSLFile.mConnParameters.ResetResponse,
								Driver.Courier.ACourierPSLFile.mConnParameters.ResponseTime,
								Driver.Courier.ACourierPSLFile.mConnParameters.TransmitDelayTime,
								Driver.Courier.ACourierPSLFile.mConnParameters.TryCount,
								2,
								string.Empty,
								0,
								string.Empty,
								0,
								string.Empty,
								string.Empty,
								string.Empty,
								Driver.Courier.ACourierPSLFile.mConnParameters.IPAddress,
								Driver.Courier.ACourierPSLFile.mConnParameters.BayAddres,
								(Driver.Courier.ACourierPSLFile.mConnParameters.UseFixedIncomingTCPPort?1:0),
								Driver.Courier.ACourierPSLFile.mConnParameters.FixedIncomingPort);
							break;
						default:
						{
							return -1;
						}
					}
				}
				catch (System.Exception caught)
				{
					ex = caught;
					try
					{
						// A failed transfer may leave a connection open, so it is closed here;
						// errors while closing are ignored so the original exception is the one
						// logged.
						if (Driver.Courier.ACourierPSLFile.mPSLEdFileOpsEx2 != null)
						{
							Driver.Courier.ACourierPSLFile.mPSLEdFileOpsEx2.CloseConnection();
						}
					}
					catch (System.Exception)
					{
					}
					Studio.Logger.EventLogger.Instance.WriteException(
						ex);
					System.Diagnostics.Debug.WriteLine(
						ex.ToString());
					return -1;
				}
			}
			finally
			{
				Monitor.Exit(
					Driver.Courier.ACourierPSLFile.m_oMonitoredObject);
			}
			// Only reached by breaking out of the switch, i.e. after a relay call returned
			// normally.
			System.Diagnostics.Debug.WriteLine(
				string.Concat("Studio::Data::Driver::Courier::ACourierPSLFile::Download(): ", "Operation success."));
			return 0;
		}

		/// <summary>
		/// Sends the file at FilePath/FileName to the relay, also passing ReferenceID; returns 0
		/// after a normal relay call and -1 for missing settings, an unknown port type or any
		/// exception.
		/// </summary>
		public override int Upload()
		{
			string pslPath = null;
			System.Exception ex = null;
			int result;
			try
			{
				try
				{
					// Same locking and interface-refresh order as Download; the finally below
					// releases the lock even on the early return in the default branch.
					Monitor.Enter(Driver.Courier.ACourierPSLFile.m_oMonitoredObject);
					this.ReCreateCOMStaf();
					if (Driver.Courier.ACourierPSLFile.mConnParameters == null)
					{
						result = -1;
					}
					else if (Driver.Courier.ACourierPSLFile.mPSLEdFileOpsEx2 == null)
					{
						result = -1;
					}
					else
					{
						pslPath = System.IO.Path.Combine(
							FilePath,
							FileName);
						System.Diagnostics.Debug.WriteLine(
							string.Concat("Studio::Data::Driver::Courier::ACourierPSLFile::Upload(): ", pslPath));
						// Port types are grouped as in Download: 1–4 pass 0 and 6–8 pass 2 in the
						// argument after TryCount.
						switch (Driver.Courier.ACourierPSLFile.mConnParameters.PortType)
						{
							case 1:
							case 2:
							case 3:
							case 4:
								{
									System.Diagnostics.Debug.WriteLine(
										string.Format(
											"SendFileToRelay({0},{1},{2},{3},{4},{5},{6},{7},{8},{9},{10},{11},{12},{13},{14},{15},{16},{17},{18},{19},{20},{21},{22},{23},{24},{25},{26},{27},{28},{29})",
											new object[]
											{
												pslPath,
												"****",
												Driver.Courier.ACourierPSLFile.mConnParameters.DeviceAddress,
												this.PSLGroupID(),
												this.m_strReferenceID,
												this.PSLCRCMap(),
												this.KeepConn(),
												Driver.Courier.ACourierPSLFile.mConnParameters.FixedComPort,
												Driver.Courier.ACourierPSLFile.mConnParameters.BaudRate,
												Driver.Courier.ACourierPSLFile.mConnParameters.Framing,
												Driver.Courier.ACourierPSLFile.mConnParameters.Parity,
												Driver.Courier.ACourierPSLFile.mConnParameters.BusyCount,
												Driver.Courier.ACourierPSLFile.mConnParameters.BusyHoldOff,
												Driver.Courier.ACourierPSLFile.mConnParameters.GlobalTransmitTime,
												Driver.Courier.ACourierPSLFile.mConnParameters.ResetResponse,
												Driver.Courier.ACourierPSLFile.mConnParameters.ResponseTime,
												Driver.Courier.ACourierPSLFile.mConnParameters.TransmitDelayTime,
												Driver.Courier.ACourierPSLFile.mConnParameters.TryCount,
												0,
												string.Empty,
												0,
												string.Empty,
												0,
												string.Empty,
												string.Empty,
												string.Empty,
												Driver.Courier.ACourierPSLFile.mConnParameters.IPAddress,
												Driver.Courier.ACourierPSLFile.mConnParameters.BayAddres,
												Driver.Courier.ACourierPSLFile.mConnParameters.UseFixedIncomingTCPPort ? 1 : 0,
												Driver.Courier.ACourierPSLFile.mConnParameters.FixedIncomingPort
											}));
									// ReferenceID goes in the fifth position, between the group
									// and the CRC value; Download has no such argument.
									Driver.Courier.ACourierPSLFile.mPSLEdFileOpsEx2.SendFileToRelay(
										pslPath,
										Driver.Courier.ACourierPSLFile.mConnParameters.Password,
										Driver.Courier.ACourierPSLFile.mConnParameters.DeviceAddress,
										this.PSLGroupID(),
										this.m_strReferenceID,
										this.PSLCRCMap(),
										this.KeepConn(),
										Driver.Courier.ACourierPSLFile.mConnParameters.FixedComPort,
										Driver.Courier.ACourierPSLFile.mConnParameters.BaudRate,
										Driver.Courier.ACourierPSLFile.mConnParameters.Framing,
										Driver.Courier.ACourierPSLFile.mConnParameters.ParityCourierPSL,
										Driver.Courier.ACourierPSLFile.mConnParameters.BusyCount,
										Driver.Courier.ACourierPSLFile.mConnParameters.BusyHoldOff,
										Driver.Courier.ACourierPSLFile.mConnParameters.GlobalTransmitTime,
										Driver.Courier.ACourierPSLFile.mConnParameters.ResetResponse,
										Driver.Courier.ACourierPSLFile.mConnParameters.ResponseTime,
										Driver.Courier.ACourierPSLFile.mConnParameters.TransmitDelayTime,
										Driver.Courier.ACourierPSLFile.mConnParameters.TryCount,
										0,
										string.Empty,
										0,
										string.Empty,
										0,
										string.Empty,
										string.Empty,
										string.Empty,
										Driver.Courier.ACourierPSLFile.mConnParameters.IPAddress,
										Driver.Courier.ACourierPSLFile.mConnParameters.BayAddres,
										Driver.Courier.ACourierPSLFile.mConnParameters.UseFixedIncomingTCPPort ? 1 : 0,
										Driver.Courier.ACourierPSLFile.mConnParameters.FixedIncomingPort);
									break;
								}
							case 8:
							case 6:
							case 7:
								Driver.Courier.ACourierPSLFile.mPSLEdFileOpsEx2.SendFileToRelay(
									pslPath,
									Driver.Courier.ACourierPSLFile.mConnParameters.Password,
									Driver.Courier.ACourierPSLFile.mConnParameters.DeviceAddress,
									this.PSLGroupID(),
									this.m_strReferenceID,
									this.PSLCRCMap(),
									this.KeepConn(),
									Driver.Courier.ACourierPSLFile.mConnParameters.FixedComPort,
									Driver.Courier.ACourierPSLFile.mConnParameters.BaudRate,
									Driver.Courier.ACourierPSLFile.mConnParameters.Framing,
									Driver.Courier.ACourierPSLFile.mConnParameters.ParityCourierPSL,
									Driver.Courier.ACourierPSLFile.mConnParameters.BusyCount,
									Driver.Courier.ACourierPSLFile.mConnParameters.BusyHoldOff,
									Driver.Courier.ACourierPSLFile.mConnParameters.GlobalTransmitTime,
									Driver.Courier.ACourierPSLFile.mConnParameters.ResetResponse,
									Driver.Courier.ACourierPSLFile.mConnParameters.ResponseTime,
									Driver.Courier.ACourierPSLFile.mConnParameters.TransmitDelayTime,
									Driver.Courier.ACourierPSLFile.mConnParameters.TryCount,
									2,
									string.Empty,
									0,
									string.Empty,
									0,
									string.Empty,
									string.Empty,
									string.Empty,
									Driver.Courier.ACourierPSLFile.mConnParameters.IPAddress,
									Driver.Courier.ACourierPSLFile.mConnParameters.BayAddres,
									Driver.Courier.ACourierPSLFile.mConnParameters.UseFixedIncomingTCPPort ? 1 : 0,
									Driver.Courier.ACourierPSLFile.mConnParameters.FixedIncomingPort);
								break;
							default:
							{
								// An unsupported port type leaves without touching the relay; the
								// lock is still released by the outer finally.
								result = -1;
								return result;
							}
						}
						result = 0;
					}
				}
				catch (System.Exception caught)
				{
					ex = caught;
					Studio.Logger.EventLogger.Instance.WriteException(
						ex);
					System.Diagnostics.Debug.WriteLine(
						ex.ToString());
					result = -1;
				}
			}
			finally
			{
				Monitor.Exit(
					Driver.Courier.ACourierPSLFile.m_oMonitoredObject);
			}
			// The success trace runs after the lock is released and only when the result is 0.
			if (result == 0)
			{
				System.Diagnostics.Debug.WriteLine(
					string.Concat("Studio::Data::Driver::Courier::ACourierPSLFile::Upload(): ", "Operation success."));
			}
			return result;
		}

		public override void ReleaseDescriptor()
		{
		}

		/// <summary>
		/// Always false: this type keeps no open handle between calls.
		/// </summary>
		public override bool IsOpened()
		{
			return false;
		}

		/// <summary>
		/// Parses the file header, stores the parsed model in Model, and reports whether the device
		/// model matches any secondary model or, failing those, the main model.
		/// </summary>
		public override bool CheckModelMatch(Studio.Data.Model.Configuration.DataDevice device)
		{
			int readResult = 0;
			System.Diagnostics.Debug.Assert(!string.IsNullOrEmpty(this.FileName));
			System.Diagnostics.Debug.Assert(!string.IsNullOrEmpty(this.FilePath));
			// With a null FilePath the bare FileName is parsed, relative to the current directory.
			string pslPath = this.FileName;
			if (FilePath != null)
			{
				pslPath = System.IO.Path.Combine(
					FilePath,
					FileName);
			}
			string modelNumber = string.Empty;
			string s1ModelNumbers = string.Empty;
			ushort settingsVersion = 0;
			try
			{
				readResult = this.ReadPSLFile(
					pslPath,
					ref modelNumber,
					ref s1ModelNumbers,
					ref settingsVersion);
				// An unreadable file is a mismatch, and Model is left unchanged.
				if (readResult != 0)
				{
					return false;
				}
				base.Model = modelNumber;
			}
			catch (System.Exception ex)
			{
				System.Diagnostics.Debug.WriteLine(
					string.Concat("Studio::Data::Driver::Courier::ACourierPSLFile::CheckModelMatch(): ", "ReadPSLFile() failed. Exception occured."));
				System.Diagnostics.Debug.WriteLine(
					string.Concat("Studio::Data::Driver::Courier::ACourierPSLFile::CheckModelMatch(): ", ex.Message));
			}
			// The list holds space-separated entries with a trailing space, so the final empty
			// token from Split is skipped by the check inside the loop.
			if (!string.IsNullOrEmpty(s1ModelNumbers))
			{
				string[] s1Models = s1ModelNumbers.Split(
					new char[]
					{
						' '
					});
				for (int i = 0;
					i < s1Models.Length;
					i++)
				{
					string s1Model = s1Models[i];
					// The device model is the first argument, so a '*' or '?' in either the device
					// model or the file entry acts as a wildcard.
					if (!string.IsNullOrEmpty(s1Model) && this.WildCardMatch(device.Model, s1Model))
					{
						return true;
					}
				}
				// When no secondary entry matches, the main model is tried as the last resort.
				return this.WildCardMatch(device.Model, modelNumber);
			}
			return this.WildCardMatch(device.Model, modelNumber);
		}

		/// <summary>
		/// Releases this type's resources and then the base's when disposing; the finally makes the
		/// base disposal run even if ReleaseResources throws.
		/// </summary>
		[HandleProcessCorruptedStateExceptions]
		protected override void Dispose(bool A_0)
		{
			if (A_0)
			{
				try
				{
					this.ReleaseResources();
				}
				finally
				{
					base.Dispose(true);
				}
				return;
			}
			base.Dispose(false);
		}

		/// <summary>
		/// Domain number for this file; protected, so only this type and subclasses assign it, and
		/// the constructor sets 0.
		/// </summary>
		protected int Domain
		{
			get
			{
				return mDomain;
			}
			set
			{
				mDomain = value;
			}
		}

		/// <summary>
		/// Reads header lines in UTF-16 until the first empty line or end of file, then copies what
		/// it found into the ref arguments. Returns 0 on success; on any exception it logs and
		/// returns -1, leaving the ref arguments unchanged.
		/// </summary>
		private int ReadPSLFile(string pathToPSL, ref string ModelNumber, ref string S1ModelNumber, ref ushort SettingsVersion)
		{
			string minorText = null;
			string s1ModelList = null;
			string s1Model = null;
			int result;
			string model = null;
			string line = null;
			string versionText = null;
			bool versionFound = false;
			bool modelFound = false;
			byte[] array = null;
			System.Exception ex = null;
			model = string.Empty;
			versionText = string.Empty;
			ushort settingsVersion = 0;
			s1ModelList = string.Empty;
			System.IO.StreamReader streamReader = null;
			bool readerOpened = false;
			try
			{
				// Encoding.Unicode reads the file as UTF-16 little-endian text.
				streamReader = new System.IO.StreamReader(
					pathToPSL,
					System.Text.Encoding.Unicode);
				readerOpened = true;
				while (true)
				{
					line = streamReader.ReadLine();
					// End of file is turned into an empty line so the blank-line check below also
					// stops the loop, which ensures it ends.
					if (line == null)
					{
						line = string.Empty;
					}
					// Only the first MODEL line counts; its value is everything after the first
					// colon, trimmed, e.g. "MODEL: P543" gives "P543". A line with no colon keeps
					// its whole text, since IndexOf returns -1 and Remove(0, 0) removes nothing.
					if (!modelFound && line.StartsWith("MODEL"))
					{
						modelFound = true;
						int index = line.IndexOf(":");
						model = line.Remove(
							0,
							index + 1);
						model = model.Trim();
					}
					else if (line.StartsWith("S1_MODEL"))
					{
						int index = line.IndexOf(":");
						s1Model = line.Remove(
							0,
							index + 1);
						s1Model = s1Model.Trim();
						// Only the part before the first comma is kept, so "S1_MODEL: P54*, extra"
						// adds "P54*".
						index = s1Model.IndexOf(",");
						if (index >= 0)
						{
							s1Model = s1Model.Remove(
								index);
						}
						// Every S1_MODEL line is appended with a trailing space, building the
						// space-separated list CheckModelMatch splits.
						s1ModelList = string.Concat(
							s1ModelList, 
							s1Model + " ");
					}
					else if (!versionFound && line.StartsWith("VERSION"))
					{
						// Only the first VERSION line counts; a non-numeric part makes
						// ushort.Parse throw, which ends parsing with -1.
						versionFound = true;
						int index = line.IndexOf(":");
						int minorVersion = 0;
						versionText = line.Remove(
							0,
							index + 1);
						versionText = versionText.Trim();
						// The text after the first dot is the minor part, e.g. "3.12" gives minor
						// 12 and major "3"; a value with no dot leaves minor at 0.
						index = versionText.IndexOf(".");
						if (index >= 0)
						{
							minorText = versionText.Substring(
								index + 1);
							minorVersion = ushort.Parse(minorText);
							versionText = versionText.Remove(
								index);	
						}
						ushort majorVersion = ushort.Parse(
							versionText);
						// Reversing the two bytes swaps them on any platform, putting the major
						// number in the high byte: major 3 becomes 0x0300 (768).
						array = BitConverter.GetBytes(
							majorVersion);
						Array.Reverse(
							array);
						settingsVersion = BitConverter.ToUInt16(
							array,
							0);
						// The minor number is added to the low byte, so "3.12" gives 768 + 12 =
						// 780; the cast keeps only the low 16 bits of the sum.
						settingsVersion = (ushort)((uint)(ushort)minorVersion + (uint)settingsVersion);
					}
					// A blank line ends the header; MODEL and VERSION outputs are only written if
					// those lines were seen, while the S1 list is always written, possibly empty.
					if (String.IsNullOrEmpty(line))
					{
						if (modelFound)
						{
							ModelNumber = model;
						}
						if (versionFound)
						{
							SettingsVersion = settingsVersion;
						}
						S1ModelNumber = s1ModelList;
						break;
					}
				}
			}
			catch (System.Exception caught)
			{
				ex = caught;
				Studio.Logger.EventLogger.Instance.WriteError(
					"'ReadPSLFile' throws an exception.");
				Studio.Logger.EventLogger.Instance.WriteException(
					ex);
				result = -1;
				return result;
			}
			finally
			{
				// The flag stops Close from being called when the StreamReader constructor itself
				// threw.
				if (readerOpened)
				{
					streamReader.Close();
				}
			}
			result = 0;
			return result;
		}

		/// <summary>
		/// Compares the two strings position by position over the shorter length, so extra trailing
		/// characters in either string are ignored and an empty string matches anything.
		/// </summary>
		private bool WildCardMatch(string s, string p) 
		{
			bool result;
			for (int i = 0;
				i < Math.Min(
					s.Length,
					p.Length);
				i++) 
			{
				// A '*' at the current position in either string accepts everything from there on,
				// e.g. "P54*" matches "P5431".
				if (s[i] == '*' || p[i] == '*') 
				{
					result = true;
					return result;
				}
				// A '?' in either string matches any single character; any other difference stops
				// at once, so "P14*" fails against "P543" at the second character before its '*'
				// is reached.
				if (s[i] != '?' && s[i] != p[i] && p[i] != '?') 
				{
					result = false;
					return result;
				}
			}
			result = true;
			return result;
		}

		/// <summary>
		/// Closes any connection on the shared interface and, when that interface has been cleared,
		/// builds a new one from PSLFactory. Returns true when the interface is usable afterwards;
		/// callers check the static field instead of this result.
		/// </summary>
		private bool ReCreateCOMStaf()
		{
			bool result = false;
			Studio.Data.Model.PSLFactory pSLFactory = null;
			System.Exception ex = null;
			System.Runtime.InteropServices.ExternalException externalException = null;
			ex = null;
			pSLFactory = null;
			externalException = null;
			result = true;
			try
			{
				// With no interface at entry nothing is closed and the result stays true, so the
				// block below does not create one.
				if (Driver.Courier.ACourierPSLFile.mPSLEdFileOpsEx2 != null)
				{
					Driver.Courier.ACourierPSLFile.mPSLEdFileOpsEx2.CloseConnection();
				}
			}
			catch (System.Runtime.InteropServices.ExternalException caughtExternal)
			{
				externalException = caughtExternal;
				// Only this COM error code clears the shared interface so it can be rebuilt below;
				// other COM errors are ignored and keep the result true.
				if (externalException.ErrorCode == -2147023174)
				{
					result = false;
					Driver.Courier.ACourierPSLFile.mPSLEdFileOpsEx2 = null;
				}
			}
			catch (System.Exception caught)
			{
				// A non-COM exception sets the result to false but keeps the existing interface,
				// so the null check below creates nothing new.
				ex = caught;
				System.Diagnostics.Debug.WriteLine(
					ex.ToString());
				result = false;
			}
			if (!result)
			{
				try
				{
					if (Driver.Courier.ACourierPSLFile.mPSLEdFileOpsEx2 == null)
					{
						pSLFactory = new Studio.Data.Model.PSLFactory();
						if (pSLFactory != null)
						{
							// The factory is used only through this interface; if the cast yields
							// null the error is logged and the result stays false.
							Driver.Courier.ACourierPSLFile.mPSLEdFileOpsEx2 = (pSLFactory as Studio.Data.Model.IPSLEdFileOpsEx2);
							if (Driver.Courier.ACourierPSLFile.mPSLEdFileOpsEx2 != null)
							{
								result = true;
							}
							else
							{
								Studio.Logger.EventLogger.Instance.WriteError(
									"PSL Interface is not available.");
							}
						}
					}
				}
				catch (System.Exception caught)
				{
					ex = caught;
					Studio.Logger.EventLogger.Instance.WriteException(
						ex);
				}
			}
			return result;
		}

		/// <summary>
		/// Translates the stored CRC type for the relay: 0 becomes 2, 1 stays 1, 2 becomes 0, and
		/// any other value passes through unchanged.
		/// </summary>
		private int PSLCRCMap()
		{
			int crcType = this.m_intCrcType;
			int result;
			if (crcType != 0)
			{
				if (crcType != 1)
				{
					if (crcType != 2)
					{
						result = crcType;
					}
					else
					{
						result = 0;
					}
				}
				else
				{
					result = 1;
				}
			}
			else
			{
				result = 2;
			}
			return result;
		}

		/// <summary>
		/// Turns the 1-based GroupID into the 0-based group the relay calls take, so the default 1
		/// becomes 0.
		/// </summary>
		private int PSLGroupID()
		{
			return this.m_intGroupID - 1;
		}

		/// <summary>
		/// Always 0; this value is passed as the keep-connection argument of both relay calls.
		/// </summary>
		private int KeepConn()
		{
			return 0;
		}
	}
}
