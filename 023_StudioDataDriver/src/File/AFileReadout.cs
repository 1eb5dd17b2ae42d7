using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.ExceptionServices;
using System.Threading;

using Studio.Data.Library;

namespace Studio.Data.Driver.File
{
/// <summary>
/// Abstraction for File Readout acquisition subsystem.
/// </summary>
public abstract class AFileReadout : AFileTyped
{
	#region Protected Properties
	/// <summary>
	/// Iteration interval in ms.
	/// </summary>
	protected int mIterationInterval;

	/// <summary>
	/// Interval between two setting reads in ms.
	/// </summary>
	protected int mInterReadInterval;
	#endregion

	#region Public Properties
	#region Settings
	/// <summary>
	/// Possible settings collection.
	/// </summary>
	protected AReadoutSettingsCollection m_pPossibleSettingsCollection;

	/// <summary>
	/// Selected settings collection.
	/// </summary>
	protected AReadoutSettingsCollection m_pSelectedSettingsCollection;

	/// <summary>
	/// All selected settings sequence, including:
	/// - SettingName strings;
	/// - Tokens of Special Commands
	/// </summary>
	protected List<string> m_pAllSelectedSequence;
	#endregion
	#endregion

	#region Public Events
	/// <summary>
	/// Setting Readout Starting Event.
	/// </summary>
	public event EventHandler<AReadoutEventArgs>?
	SettingReadoutStarting = null;

	/// <summary>
	/// Raises the Setting Readout Starting Event.
	/// </summary>
	protected void RaiseSettingReadoutStarting(Object? /*IN,NN*/ pSender, AReadoutEventArgs /*IN,NN*/ pEventArgs)
	{
		// Copying the delegate to a local first means a handler that unsubscribes between the null
		// check and the call cannot cause a null reference.
		EventHandler<AReadoutEventArgs>? pEvent = this.SettingReadoutStarting;
		pEvent?.Invoke(pSender, pEventArgs);
	}


	/// <summary>
	/// Setting Readout Ended Event.
	/// </summary>
	public event EventHandler<AReadoutEventArgs>?
	SettingReadoutEnded = null;

	/// <summary>
	/// Raises the Setting Readout Ended Event.
	/// </summary>
	protected void RaiseSettingReadoutEnded(Object? /*IN,NN*/ pSender, AReadoutEventArgs /*IN,NN*/ pEventArgs)
	{
		// Copied to a local for the same reason as the starting event.
		EventHandler<AReadoutEventArgs>? pEvent = this.SettingReadoutEnded;
		pEvent?.Invoke(pSender, pEventArgs);
	}
	#endregion

	/// <summary>
	/// Constructor.
	/// </summary>
	protected AFileReadout(/* No arguments */)
	: base()
	{
		bool bConstructed = false;

		try
		{
			this.m_iCancel = 0;

			this.m_pPossibleSettingsCollection = new AReadoutSettingsCollection(/* No arguments */);
			this.m_pSelectedSettingsCollection = new AReadoutSettingsCollection(/* No arguments */);
			this.m_pAllSelectedSequence = new List<string>(/* No arguments */);

			// Defaults are 1000 ms per iteration and 50 ms between reads, both at or above the
			// floors the setters enforce.
			this.mIterationInterval = 1000;
			this.mInterReadInterval = 50;

			bConstructed = true;
		}
		finally
		{
			#region Preventing class leakage

			// If any step above throws, the base is disposed so a half-built instance is not left
			// open.
			if(!bConstructed)
			{
				/// Not to leave the current instance in opened state
				base.Dispose(true);
			}

			#endregion
		}
	}


	private void ClearComponents(/* No arguments */)
	{
		// After this runs the fields are null, so the collection properties return null once the
		// object is disposed.
		List<string>                       pAllSelectedSequence            = this.m_pAllSelectedSequence;
		AReadoutSettingsCollection?        pSelectedSettingsCollection     = this.m_pSelectedSettingsCollection;
		AReadoutSettingsCollection?        pPossibleSettingsCollection     = this.m_pPossibleSettingsCollection;


		if(pPossibleSettingsCollection != null)
		{
			pPossibleSettingsCollection.Clear();
			pPossibleSettingsCollection = null;

			m_pPossibleSettingsCollection = null!;
		}

		if(pSelectedSettingsCollection != null)
		{
			pSelectedSettingsCollection.Clear();
			pSelectedSettingsCollection = null;

			m_pSelectedSettingsCollection = null!;
		}

		if(pAllSelectedSequence != null)
		{
			pAllSelectedSequence.Clear();
			pAllSelectedSequence = null;

			m_pAllSelectedSequence = null!;
		}
	}

	/// <summary>
	/// Gets or sets minimal interval of one iteration in ms.
	/// </summary>
	public int IterationInterval
	{
		get
		{
			return this.mIterationInterval;
		}

		set
		{
			const int		k_iMIN1_ITER_INTERVAL = 50;


			// Values below 50 are raised to 50, so a request of 10 ms gives 50 ms.
			if(value<k_iMIN1_ITER_INTERVAL)
			{
				this.mIterationInterval = k_iMIN1_ITER_INTERVAL;
			}
			else
			{
				this.mIterationInterval = value;
			}
		}
	}


	/// <summary>
	/// Gets or sets minimal interval between two setting reads in ms.
	/// </summary>
	public int InterReadInterval
	{
		get
		{
			return this.mInterReadInterval;
		}

		set
		{
			const int		k_iMIN1_READ_INTERVAL = 50;


			// Same floor as the iteration interval. The sleep runs before every setting, so 10
			// settings at 50 ms take at least 500 ms per cycle.
			if(value<k_iMIN1_READ_INTERVAL)
			{
				this.mInterReadInterval = k_iMIN1_READ_INTERVAL;
			}
			else
			{
				this.mInterReadInterval = value;
			}
		}
	}


	/// <summary>
	/// Gets possible settings collection.
	/// </summary>
	public virtual AReadoutSettingsCollection PossibleSettingsCollection
	=> m_pPossibleSettingsCollection;


	/// <summary>
	/// Gets selected settings collection.
	/// </summary>
	public virtual AReadoutSettingsCollection SelectedSettingsCollection
	=> m_pSelectedSettingsCollection;


	/// <summary>
	/// Gets selected settings sequence, including:
	/// - SettingName strings;
	/// - Tokens of Special Commands
	/// </summary>
	public virtual List<string> AllSelectedSettingsSequence
	=> m_pAllSelectedSequence;


	/// <summary>
	/// Creates the specified file.
	/// </summary>
	/// <returns>Returns 0 for success; otherwise -1.</returns>
	public virtual int Create(/* No arguments */)
	{
		// CreateText truncates an existing file, so Create also empties a file that is already
		// there.
		string			sFilePath = Path.Combine(this.FilePath,this.FileName);
		StreamWriter?	pStreamWriter;
		int				iRetVal;


		#region Try-Catch Area
		pStreamWriter = null;

		try
		{
			/// Opening Stream
			/// Creating File
			pStreamWriter = System.IO.File.CreateText(sFilePath);
			if(pStreamWriter != null)
			{
			}
			else
			{
				return -1;
			}



			iRetVal       = 0;


			/// Closing Stream
			pStreamWriter.Close();
		}
		catch(Exception pException)
		{
			/// No need to log due to such error means valid functionality

			System.Diagnostics.Debug.WriteLine("Studio::Data::Driver::File::AFileReadout::Create(): "+pException.Message);

			// The writer is closed here too, so a failure during writing does not leave the file
			// locked.
			if(pStreamWriter != null)
			{
				pStreamWriter.Close();
			}


			iRetVal = -1;
		}
		#endregion


		return iRetVal;
	}
	
	/// <summary>
	/// Downloads the specified file.
	/// </summary>
	/// <returns>Returns 0 for success; otherwise -1.</returns>
	public override int Download(/* No arguments */)
	{
		/// No download functionality
		return -1;
	}
	
	/// <summary>
	/// Uploads the specified file.
	/// </summary>
	/// <returns>Returns 0 for success; otherwise -1.</returns>
	public override int Upload(/* No arguments */)
	{
		/// No upload functionality
		return -1;
	}
	
	/// <summary>
	/// Gets information from file.
	/// </summary>
	/// <returns>Returns 0 for success; otherwise -1.</returns>
	public override int Read(/* No arguments */)
	{
		string			sFilePath = Path.Combine(this.FilePath,this.FileName);
		FileStream?		pFileStream;
		StreamReader?	pStreamReader;
		string?			sLine;
		string?			sTrimmedLine;
		int				iRetVal;
		bool			bCreateFile;


		iRetVal                          = 0;
		bCreateFile                      = false;

		#region Try-Catch Area
		pFileStream   = null;
		pStreamReader = null;

		try
		{
			if(System.IO.File.Exists(sFilePath))
			{
				/// Clearing 'SelectedSettings' and 'AllSelectedSequence'
				/// Not to erase them if read is called twice or more for any reason
				this.m_pSelectedSettingsCollection.Clear();
				this.m_pAllSelectedSequence.Clear();

				// With no possible settings the file is not read at all and 0 is returned, leaving
				// both selected lists empty.
				if(this.m_pPossibleSettingsCollection.Count<=0)
				{
					/// Note! This is an abnormal situation:
					/// - either initialisation of settings at construction is failed...,
					/// - or this function is called prior to construction!

					return 0;
				}

				
				/// Opening the exising file
				pFileStream = System.IO.File.OpenRead(sFilePath);
				if(pFileStream != null)
				{
				}
				else
				{
					return -1;
				}

				/// NOTE. Do not CLOSE the 'Stream' until reading is done!

				pStreamReader = new StreamReader(pFileStream);
				// The reader takes the open file stream, so the stream must stay open until
				// reading is finished.
				if(pStreamReader != null)
				{
				}
				else
				{
					pFileStream.Close();

					return -1;
				}


				/// Reading File !!! Does not Close it !!!
				sLine         = null;
				sTrimmedLine  = null;

				for(;;)
				{
					sLine = pStreamReader.ReadLine();
					if(sLine == null) break;

					// A line starting with "-" ends the list, so anything after it in the file is
					// never loaded. The check runs on the untrimmed line, so an indented "-" does
					// not stop reading.
					if(sLine.StartsWith("-")) break;

					sTrimmedLine = sLine.Trim();
					if(string.IsNullOrEmpty(sTrimmedLine)) continue;

					// The untrimmed line is stored even when it names no possible setting, so
					// special-command tokens keep their place and order and Write puts them back
					// unchanged. A name repeated in the file is added here each time, but only
					// once to the selected collection.
					this.m_pAllSelectedSequence.Add(sLine);

					// The lookup uses the untrimmed line, so a name with leading or trailing
					// spaces is kept in the sequence but not selected.
					bool bContains = this.m_pPossibleSettingsCollection.Contains(sLine);
					if(!this.m_pSelectedSettingsCollection.Contains(sLine) && bContains)
					{
						this.m_pSelectedSettingsCollection.Add(this.m_pPossibleSettingsCollection[sLine]);
					}
				}

				
				/// Closing Stream
				pStreamReader.Close();
				pFileStream.Close();

				pStreamReader = null;
				pFileStream = null;
			}
			else
			{
				bCreateFile = true;
			}
		}
		catch(Exception pException)
		{
			/// No need to log due to such error means valid functionality

			System.Diagnostics.Debug.WriteLine("Studio::Data::Driver::File::AFileReadout::Read(): "+pException.Message);

			// The reader is closed before the stream it wraps, the same order as in the normal
			// path.
			if(pStreamReader != null)
			{
				pStreamReader.Close();
			}

			if(pFileStream != null)
			{
				pFileStream.Close();
			}


			iRetVal = -1;
		}
		#endregion

		// Creating runs after the try area, so a missing file gives a new empty file and Read
		// still returns 0. The result of Create is ignored.
		if(bCreateFile)
		{
			this.Create(/* No arguments */);
		}

		return iRetVal;
	}
	
	/// <summary>
	/// Sets information to file.
	/// </summary>
	/// <returns>Returns 0 for success; otherwise -1.</returns>
	public override int Write(/* No arguments */)
	{
		string			sFilePath = Path.Combine(this.FilePath,this.FileName);
		StreamWriter?	pStreamWriter;
		int				iRetVal;


		#region Try-Catch Area
		pStreamWriter = null;

		try
		{
			/// Opening Stream
			/// Creating File
			pStreamWriter = System.IO.File.CreateText(sFilePath);
			if(pStreamWriter != null)
			{
			}
			else
			{
				return -1;
			}


			/// Writing File
			foreach(string pString in this.m_pAllSelectedSequence)
			{
				pStreamWriter.WriteLine(pString);
			}

			iRetVal       = 0;


			/// Closing Stream
			pStreamWriter.Close();
		}
		catch(Exception pException)
		{
			/// No need to log due to such error means valid functionality

			System.Diagnostics.Debug.WriteLine("Studio::Data::Driver::File::AFileReadout::Write(): "+pException.Message);

			if(pStreamWriter != null)
			{
				// The writer is closed after a failure so the file is not left locked, which would
				// also keep ForceWrite from restoring the attributes.
				pStreamWriter.Close();
			}


			iRetVal = -1;
		}
		#endregion


		return iRetVal;
	}
	
	/// <summary>
	/// Forcedly sets information to file.
	/// </summary>
	/// <returns>Returns 0 for success; otherwise -1.</returns>
	public override int ForceWrite(/* No arguments */)
	{
		string				sFilePath = Path.Combine(this.FilePath,this.FileName);
		// Normal is what gets restored if the file did not exist before the write.
		FileAttributes		eAttrs = FileAttributes.Normal;
		int					iRetVal;


		if(System.IO.File.Exists(sFilePath))
		{
			/// Changing attributes of the file readonly to readwrite to rewrite
			eAttrs = System.IO.File.GetAttributes(sFilePath);
			// The attributes are cleared because CreateText fails on a read-only file.
			System.IO.File.SetAttributes(sFilePath,FileAttributes.Normal);
		}



		// Write recreates the file, so its old content is replaced by the current sequence.
		iRetVal = this.Write(/* (OUT) Write status */);


		// The old attributes are restored whether Write succeeded or not, as long as the file is
		// still there.
		if(System.IO.File.Exists(sFilePath))
		{
			/// Restoring original attributes of the file
			System.IO.File.SetAttributes(sFilePath,eAttrs);
		}


		return iRetVal;
	}


	/// <summary>
	/// Implements the Readout Start driver operation. IMPORTANT! Blocking call - must be called from the separate thread.
	/// </summary>
	/// <returns>Returns 0 for success; otherwise -1. Specific error code is provided by the vendor.</returns>
	public virtual int CyclicReadoutStart(/* No arguments */)
	{
		return 0;
	}


	/// <summary>
	/// Implements the Readout Stop driver operation. IMPORTANT! Blocking call - must be called from the separate thread.
	/// </summary>
	/// <returns>Returns 0 for success; otherwise -1. Specific error code is provided by the vendor.</returns>
	public virtual int CyclicReadoutStop(/* No arguments */)
	{
		return 0;
	}


	/// <summary>
	/// Implements the Readout Iteration
	/// </summary>
	/// <returns>Returns 0 for success; otherwise -1. Specific error code is provided by the vendor.</returns>
	public abstract int CyclicReadoutStep(ISetting /* IN,NN */ pSetting);


	/// <summary>
	/// Implements the step during the Readout Iteration
	/// </summary>
	/// <returns>Returns 0 for success; otherwise -1. Specific error code is provided by the vendor.</returns>
	protected abstract int CyclicReadoutIterationAtOnce(/* No arguments */);


	/// <summary>
	/// Implements the Readout Iteration
	/// </summary>
	/// 
	/// <returns>Returns 0 for success; otherwise -1.</returns>
	public virtual int CyclicReadoutIteration(/* No arguments */)
	{
		int			iSettingsIterationRetVal;
		int			iSettingIterationRetVal;
		int			iRetVal = 0;
		bool		bIsOpened = this.IsOpened(/* No arguments */);
		
		
		// Nothing is read and no event is raised unless the driver is opened.
		if(!bIsOpened)
		{
			return -1;
		}


		/// Single time reading
		iSettingsIterationRetVal = CyclicReadoutIterationAtOnce();


		/// Multiple time reading and data display
		foreach(ISetting pSetting in m_pSelectedSettingsCollection)
		{
			// Cancel is checked only before each setting. The value gathered so far is returned,
			// and no events are raised for the settings that remain.
			if(this.m_iCancel != 0)
			{
				return iRetVal;
			}

			#region Iteration Event
			// An exception from a handler is only printed, so one faulty subscriber cannot stop
			// the cycle.
			try
			{
				this.RaiseSettingReadoutStarting(this, new AReadoutEventArgs(pSetting,0));
			}
			catch(Exception pException)
			{
				System.Diagnostics.Debug.Print("SettingReadoutStarting: "+pException.Message+"\n"+pException.StackTrace);
			}
			#endregion

			/// Waiting for a while
			Thread.Sleep(this.mInterReadInterval);

			/// Reading next setting
			iSettingIterationRetVal = CyclicReadoutStep(pSetting);
			// A failed single-time read marks every setting of this cycle as failed, even when its
			// own step succeeded.
			if((iSettingsIterationRetVal!=0)||(iSettingIterationRetVal!=0))
			{
				iSettingIterationRetVal = -1;
			}

			#region Iteration Event
			// The ended event is raised even after a failed step, so subscribers always get a
			// matching end for each start.
			try
			{
				this.RaiseSettingReadoutEnded(this, new AReadoutEventArgs(pSetting,iSettingIterationRetVal));
			}
			catch(Exception pException)
			{
				System.Diagnostics.Debug.Print("SettingReadoutEnded: "+pException.Message+"\n"+pException.StackTrace);
			}
			#endregion


			/// Accumulating return value
			iRetVal = (iSettingIterationRetVal == 0) ? iRetVal : -1;
		}


		// The result is 0 only if every setting ended with 0. An empty selection returns 0, even
		// when the single-time read failed.
		return iRetVal;
	}


	/// <summary>
	/// Deallocates resources due to which object cannot survive.
	/// </summary>
	/// <param name="disposing">If true, the method has been called directly or indirectly by a user's code. 
	///                     Managed and unmanaged resources are released.
	///                     If false, the method has been called by the runtime from inside the finalizer 
	///                     and only unmanaged resources should be released.</param>
	[HandleProcessCorruptedStateExceptions]
	protected override void Dispose(bool /* IN,NV */ disposing)
	{
		if(disposing)
		{
			#region Preventing class leakage
			// The finally block makes sure the base is disposed even if clearing throws.
			try
			{
				ClearComponents(/* No arguments */);
			}
			finally
			{
				/// Clearing hosts' links
				base.Dispose(true/* Dispose all resources! */);
			}
			#endregion
		}
		else
		{
			/// Clearing hosts' links
			base.Dispose(false/* Dispose native resources only! */);
		}
	}
}
}
