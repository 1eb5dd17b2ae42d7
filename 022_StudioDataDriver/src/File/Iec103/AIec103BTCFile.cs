/*
 * Creates a new IEC 103 BTC file through the native libraries and turns down stream-style access.
 * CreateNewFile first requires the bridge library to be initialized. It then converts Type, Model
 * and Language to ANSI buffers and asks the file library for a model file name. That name and the
 * combined FilePath and FileName are passed to the BTC library's create call. It returns 0 on
 * success, -11 if the bridge is not initialized, -1 if no model file name comes back, and -2 if
 * creation fails, while Read, Write and Download always return -1 and IsOpened always returns
 * false.
 */
using System;
using System.Diagnostics;
using Studio.Data.Driver.Iec103;
using Studio.Data.Driver.IEC103DllWrapper;
using Studio.Data.Driver.IEC103DllWrapper.File;

namespace Studio.Data.Driver.File.Iec103
{
    /// <summary>
    /// IEC103 BTC file.
    /// </summary>
    public partial class AIec103BTCFile : AFileTyped
	{
		/// <summary>
		/// Error (calculated codes)
		/// </summary>
        public enum Error
        {
            OK 							=  0,
            InvalidFile					= -11,
            DeviceMismatch			    = -12,
            /// <summary>
            /// Shares the value -11 with InvalidFile, so a caller comparing return codes cannot
            /// tell these two cases apart.
            /// </summary>
            LibraryNotInitialized		= InvalidFile,  // -11
        };

		/// <summary>
		/// Creates new file.
		/// </summary>
		/// <returns>failure code</returns>
		unsafe public virtual int CreateNewFile()
		{
            DateTime t = DateTime.Now;
            Debug.Write(t.ToLongTimeString());
            Debug.WriteLine(" "+nameof(AIec103BTCFile) + "." + nameof(CreateNewFile) + "()...");

            // Every return path below calls Debug.Unindent before leaving, which keeps the trace
            // indentation opened here balanced.
            Debug.Indent();
            
			/// Validate.
            if(!DriverManager.GetInstance().IEC103BridgeInitialized)
            {
                Debug.WriteLine(nameof(AIec103BTCFile) + "::" + nameof(CreateNewFile) + "(): " +
                    	"Iec103Bridge library is not initialized.");
                Debug.Unindent();

                DateTime t1 = DateTime.Now;
                Debug.Write(t1.ToLongTimeString());
                Debug.WriteLine(" " + nameof(AIec103BTCFile) + "::" + nameof(CreateNewFile) + "() end.");
                Debug.Flush();

                return (int)Error.LibraryNotInitialized;
            }

            Debug.Assert (Type != null);
			Debug.Assert (Model != null);
			Debug.Assert (Language != null);

            /// Creates content buffer.
            sbyte* typeBuffer = (Type != null) ? Module1.ToAnsiString(Type) : null;
            // A null property gives a null buffer; the asserts below only report this in debug
            // builds.
            sbyte* modelBuffer = (Model != null) ? Module1.ToAnsiString(Model) : null;
            sbyte* langBuffer = (Language != null) ? Module1.ToAnsiString(Language) : null;
            Debug.Assert(typeBuffer != null);
            Debug.Assert(modelBuffer != null);
            Debug.Assert(langBuffer != null);
            
			Debug.WriteLine(nameof(AIec103BTCFile) + "::" + nameof(CreateNewFile) + "(): " + 
				"Type: " + new String (typeBuffer) + 
			    "; Model: " + new String (modelBuffer) +
				"; Lang: " + new String (langBuffer) + ";");

			/// Gets model file name.
			int errorCode = -1;
            // Stays null if the lookup throws, and the check below turns that into the -1 result.
            sbyte* modelFileName = null;
            try
            {
    			modelFileName = AIec103FileDll.Iec103GetModelFileName (typeBuffer, modelBuffer, langBuffer);
            }
            catch (Exception ex) // Handle all managed exceptions.
            {
                Debug.WriteLine(nameof(AIec103BTCFile) + "::" + nameof(CreateNewFile) + "(): " + ex.Message);
            }
            finally
            {
                // Freeing in finally releases the three input buffers whether the lookup returns
                // or throws; the returned model file name is a separate pointer and is still used
                // afterward.
                Module1.FreeAnsiString(typeBuffer);
                Module1.FreeAnsiString(modelBuffer);
                Module1.FreeAnsiString(langBuffer);
            }

			// Validates.
            if(modelFileName == null || *modelFileName == (sbyte) '\0')
            {
				Debug.WriteLine(nameof(AIec103BTCFile) + "::" + nameof(CreateNewFile) + "(): " +
					"AIec103FileDll::Iec103GetModelFileName() return invalid model file name.");
                Debug.Unindent();

                DateTime t1 = DateTime.Now;
                Debug.Write(t1.ToLongTimeString());
                Debug.WriteLine(" " + nameof(AIec103BTCFile) + "::" + nameof(CreateNewFile) + "() end.");
                Debug.Flush();

                // File name is not available for the selected type, model and language.
				// should never happen, if all combo-lists on the front-end are synchronized with 
				// backend-lists.
				return -1;
            }

			// Sets file name.
            String filePath = System.IO.Path.Combine(FilePath, FileName);
            sbyte* contentBuffer;
			// An empty combined path leaves contentBuffer null, which only the following debug
			// assert reports.
			if(String.IsNullOrEmpty (filePath))
            {
                contentBuffer = null;
            }
            else
            {
                contentBuffer = Module1.ToAnsiString(filePath);
            }
            Debug.Assert (contentBuffer != null);

			Debug.WriteLine(nameof(AIec103BTCFile) + "::" + nameof(CreateNewFile) + "(): " +
            	"Full output path: " + new String (contentBuffer));

            try
            {
                // errorCode keeps its initial -1 if this call throws, so an exception here also
                // ends in the -2 result.
                errorCode = AIec103BtcDll.Iec103BtcCreate(modelFileName, contentBuffer);
            }
            catch (Exception ex) // Handle all managed exceptions.
            {
                Debug.WriteLine(nameof(AIec103BTCFile) + "::" + nameof(CreateNewFile) + "(): " + ex.Message);
            }
            finally
            {
                // Released right after the create call, whether it succeeded or threw.
                Module1.FreeAnsiString(contentBuffer);
            }

            // Validate.
            if(errorCode != 0)
            {
				Debug.WriteLine(nameof(AIec103BTCFile) + "::" + nameof(CreateNewFile) + "(): " +
                    "AIec103BtcDll::Iec103BtcCreate() failed.");
                Debug.Unindent();

                DateTime t1 = DateTime.Now;
                Debug.Write(t1.ToLongTimeString());
                Debug.WriteLine(" " + nameof(AIec103BTCFile) + "::" + nameof(CreateNewFile) + "() end.");
                Debug.Flush();
                // Kept distinct from the -1 returned when the model file name lookup fails, so
                // callers can tell which native step failed.
                return -2;
            }
                
            Debug.Unindent();
            
            DateTime t2 = DateTime.Now;
            Debug.Write(t2.ToLongTimeString());
            Debug.WriteLine(" " + nameof(AIec103BTCFile) + "::" + nameof(CreateNewFile) + "() end.");
            Debug.Flush();
            return 0;           
		}

		/// <summary>
		/// Reads file. 
		/// -> streaming not supported, always return -1
		/// </summary>
		/// <returns>-1</returns>
		public override int Read()
		{
			// This type offers no streaming; the only way it produces a file is CreateNewFile.
			return -1;
		}

		/// <summary>
		/// Write file. 
		/// -> streaming not supported, always return -1
		/// </summary>
		/// <returns>-1</returns>
		public override int Write()
		{
			return -1;
		}

		/// <summary>
		/// Downloads file.
		/// -> streaming not supported, always return -1
		/// </summary>
		/// <returns>-1</returns>
		public override int Download()
		{
			return -1;
		}

		/// <summary>
		/// Releases the descriptor.
		/// </summary>
		public override void ReleaseDescriptor()
		{
			// Streaming not supported.
		}

		/// <summary>
		/// Determines whether is opened.
		/// -> streaming not supported, always return false
		/// </summary>
		/// <returns>false</returns>
		public override bool IsOpened()
		{
			return false;
		}
	}
}
