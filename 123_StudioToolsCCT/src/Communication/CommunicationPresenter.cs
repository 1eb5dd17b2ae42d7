/*
 * Drives a device link for a Windows Forms view through one object, a `UpcCommunication` held in
 * `TransferOperation`. The view calls `Execute` with a command tag, and the outcome is stored in
 * `TransferResult` instead of being returned. Commands can open or close the link, read or write
 * one cell, move a whole block to or from a curve file, or change domain, subdomain, version and
 * reference records. `OpenConnection` must succeed before the other commands, because the cell,
 * block and record paths dereference `TransferOperation` without a null check.
 * `StayConnectionOpened` keeps `CloseConnection` from dropping an open link until it is cleared,
 * which the close command and `Dispose` both do first.
 */
using CommunicationsLib;
using System;
using System.Windows.Forms;
using Studio.Tools.CCT.Data;

namespace Studio.Tools.CCT.Communication
{
    public class CommunicationPresenter : IDisposable
    {
        /// <summary>
        /// Shared instance handed out by `Instance`. `Dispose` sets it back to null, so the next
        /// `Instance` call builds a fresh presenter.
        /// </summary>
        private static CommunicationPresenter mPresenterInstance;  

        /// CommunicSettings
        private ConnectionParameters mCommunicSettings = null;

        /// Indicates that dispose was called
        private bool disposed = false;

        /// Define the public instance of the class 
        public static CommunicationPresenter Instance(Form parentView)
        {
            if (mPresenterInstance == null)
                mPresenterInstance = new CommunicationPresenter();

            // The form is replaced on every call, so the form passed most recently is the one
            // given to the next `UpcCommunication` that `OpenConnection` creates.
            mPresenterInstance.ParentForm = parentView;
            return mPresenterInstance;
        }

        /// <summary>
        /// Defaults to BF06 referencing. `ReadCell` and `WriteCellReferencedByBF06` override it for
        /// one call and then put the saved value back.
        /// </summary>
        private bool mReferenceByBF06 = true;

        /// <summary>
        /// Constructor
        /// </summary>
        public CommunicationPresenter()
        {
            this.CommSettings = null;
        }

        /// <summary>
        /// Dispose
        /// </summary>
        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Dispose Private Implementation
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            // Check to see if Dispose has already been called.
            if (!this.disposed)
            {
                //
                // Manage resources
                //
                if (disposing)
                {
                     // The flag is cleared first because `CloseConnection` returns early while an
                     // open link is marked to stay open.
                     this.StayConnectionOpened = false;
                     this.CloseConnection();
                     mPresenterInstance = null;
                }
                //
                // Note that disposing has been done.
                //
                disposed = true;
            }
        }

        /// <summary>
        /// Returns -1 when no curve is set. Block transfers copy this value into
        /// `TransferOperation.SubDomainValue`.
        /// </summary>
        public int SubDomain
        {
            get
            {
                if (this.Curve == null )
                    return -1;
                
                return this.Curve.SubDomain;
            }
        }

        public UInt16 CellAddress{ get; set; }

        /// <summary>
        /// Empty until a connection object exists. `Execute` resets the read value before each
        /// command, so an earlier read does not show through.
        /// </summary>
        public String ReceivedCellValue
        {
            get
            {
                if ( this.TransferOperation == null )
                    return String.Empty;

                return this.TransferOperation.ReadValue;
            }
        }
        
        public String SendValue { get; set; }
        
        public Curve Curve{ get; set; }

        private Form ParentForm{ get; set; }
        
        private UpcCommunication TransferOperation { get; set; }  
        
        public OperationResultTag TransferResult {get;protected set;}

        public bool ReferenceByBF06 
        { 
            get
            {
                return mReferenceByBF06 ; 
            }
            set
            {
                mReferenceByBF06 = value;
            }
        } 
         
        /// <summary>
        /// Fails with `InvalidParameter` unless both `Curve` and `ParentForm` are set. Exceptions
        /// from the value conversions and from null `TransferOperation` dereferences are not caught
        /// here.
        /// </summary>
        public void Execute( ExecuteCommandTag command )
        {
            if ( this.Curve == null || this.ParentForm == null )
            {
                this.TransferResult = OperationResultTag.InvalidParameter;
                return;
            }

            this.TransferResult = OperationResultTag.Ok;

            // Clears the last read value so that `ReceivedCellValue` reflects only this command.
            if (this.TransferOperation != null )
                this.TransferOperation.ReadValue_ResetToDefault();

            switch (command)
            {
                case ExecuteCommandTag.OpenConnection:
                        OpenConnection();
                    // Returns straight away, so the final `FAIL` check is skipped and the result
                    // set by `OpenConnection` stays as it is.
                    return;

                case ExecuteCommandTag.CloseConnection: 
                        this.StayConnectionOpened = false;
                        CloseConnection();
                        // `IsConnectionOpened` can still be true here only when
                        // `TransferOperation` was already null, because `CloseConnection` then
                        // returns before clearing the flag.
                        if (this.IsConnectionOpened == true)
                            this.TransferResult = OperationResultTag.Failed;
                    break;

                case ExecuteCommandTag.ReceiveBlockFrom:
                        // A block read is stored at the curve's own file path, while a block write
                        // sends the shadow curve's file.
                        BlockTransferExecute(cCommsOperation.eOperation.READ_BLOCK, Curve.FilePath);
                    break;

                case ExecuteCommandTag.ReceiveCellFrom:
                         ReceiveCellFrom();
                    break;

                case ExecuteCommandTag.SendCellTo:
                    DownloadCellTo();
                    break;

                case ExecuteCommandTag.SendBlockTo:
                        BlockTransferExecute(cCommsOperation.eOperation.WRITE_BLOCK, Curve.ShadowCurve.FilePath);
                    break;

                case ExecuteCommandTag.ChangeDomainValue:
                        // Domain support is queried first, and the `OperationResult` of that query
                        // decides whether the record change is attempted.
                        this.TransferOperation.CheckDomainSupport();
                        if (this.TransferOperation.OperationResult == eResponseCode.SUCCESS )
                            this.TransferOperation.ChangeDomainRecordValue();
                        else
                            this.TransferResult = OperationResultTag.OperationNotSupported;
                    break;

                case ExecuteCommandTag.ChangeSubDomainValue:
                        // `Convert.ToInt32` throws `FormatException` for non-numeric text and
                        // gives 0 for a null `SendValue`.
                        this.TransferOperation.SubDomainValue = Convert.ToInt32( this.SendValue ) ;
                        this.TransferOperation.ChangeSubDomainRecordValue();
                    break;

                case ExecuteCommandTag.ChangeVersionValue:
                        // The value must fit in `Int16` (-32768 to 32767), otherwise
                        // `Convert.ToInt16` throws `OverflowException`.
                        this.TransferOperation.ChangeVersionRecordValue( Convert.ToInt16( this.SendValue ) );
                    break;

                case ExecuteCommandTag.ChangeReferenceRecord:
                        // Writes `SendValue` to reference cell 24 in BF06 mode. The `return` skips
                        // the generic check below, so the same `FAIL` test is repeated here.
                        ChangeReferenceRecord(); 
                        if (this.TransferOperation.OperationResult == eResponseCode.FAIL)
                            this.TransferResult = OperationResultTag.Failed;
                    return;

                default:
                    this.TransferResult = OperationResultTag.OperationNotSupported;
                    break;
            }

            // Only turns `Ok` into `Failed`. Results such as `OperationNotSupported`,
            // `PasswordRequired` or `OperationCanceled` are left unchanged.
            if ( this.TransferResult == OperationResultTag.Ok 
                && this.TransferOperation != null 
                && this.TransferOperation.OperationResult == eResponseCode.FAIL )
                this.TransferResult = OperationResultTag.Failed;

        }

        /// <summary>
        /// Reads version cell 12 in BF06 mode into `Curve.Version`. It returns 0 when
        /// `TransferResult` is `Ok` afterwards; otherwise it empties the version and returns -1.
        /// </summary>
        private int ReadVersion()
        {
            const UInt16 versionCell = 12;
            int iResult = this.ReadCellReferencedByBF06(versionCell);
            if (iResult != 0)
            {
                Curve.Version = string.Empty;
                return (-1);
            }

            Curve.Version = this.ReceivedCellValue;
            return 0;
        }

        /// <summary>
        /// Reads model cell 6 addressed directly, not via BF06, into `Curve.Model`. It empties the
        /// model and returns -1 when `TransferResult` is not `Ok`.
        /// </summary>
        private int ReadModelNumber()
        {
            const UInt16 modelCell = 6;
                int iResult = this.ReadCellAddressedDirectly(modelCell);
                if (iResult != 0)
                {
                    Curve.Model = string.Empty;
                    return (-1);
                }

                Curve.Model = this.ReceivedCellValue;
            return 0;
        }

        /// <summary>
        /// Maps any non-zero status from the write to -1, so callers see only 0 or -1.
        /// </summary>
        private int ChangeReferenceRecord()
        {
            const UInt16 ReferenceRecordCell = 24;

            int iResult = this.WriteCellReferencedByBF06(ReferenceRecordCell);
            if (iResult != 0)
            {
                iResult = -1; // Failed
            }
            return iResult;
        }

        private int ReadCellAddressedDirectly(UInt16 cellDirectAddress)
        {
            return ReadCell(cellDirectAddress, false);
        }

        private int ReadCellReferencedByBF06(UInt16 cellAddress)
        {
            return ReadCell(cellAddress, true);
        }

        /// <summary>
        /// Overwrites the public `CellAddress` without restoring it. Only the BF06 mode is saved
        /// and put back, so after `ReadCell(12, true)` the `CellAddress` is 12 while
        /// `ReferenceByBF06` keeps its earlier value.
        /// </summary>
        private int ReadCell(UInt16 cellAddress, bool byBF06)
        {
            this.CellAddress = cellAddress;
            bool referenceMode = this.ReferenceByBF06;
            this.ReferenceByBF06 = byBF06;
            this.ReceiveCellFrom();
            this.ReferenceByBF06 = referenceMode;

            return (this.TransferResult == OperationResultTag.Ok ? 0 : -1);
        }

        /// <summary>
        /// Same save and restore pattern as `ReadCell`, but it always writes in BF06 mode using the
        /// current `SendValue`.
        /// </summary>
        private int WriteCellReferencedByBF06(UInt16 cellAddress)
        {
            this.CellAddress = cellAddress;
            bool referenceMode = this.ReferenceByBF06;
            this.ReferenceByBF06 = true;
            this.DownloadCellTo();
            this.ReferenceByBF06 = referenceMode;

            return (this.TransferResult == OperationResultTag.Ok ? 0 : -1);
        }

        /// <summary>
        /// Set only by a successful `OpenConnection` and cleared by a `CloseConnection` that gets
        /// past its early return.
        /// </summary>
        public bool IsConnectionOpened{get;set;}
        public bool StayConnectionOpened { get; set; }
        public ConnectionParameters CommSettings
        {
            get
            {
                return mCommunicSettings;
            }
            set
            {
                mCommunicSettings = value;
            }
        }

        /// <summary>
        /// Does nothing if a link is already marked open. On any failure it records a specific
        /// reason and disposes the new object, and `IsConnectionOpened` becomes true only when
        /// `Initialise` returned true.
        /// </summary>
        protected void OpenConnection()
        {
            bool result = false;

            if (this.IsConnectionOpened == true)
                return;

            try
            {
                //
                // Create Transfer Object pointer
                //
                this.TransferOperation = new UpcCommunication(this.ParentForm, CommunicationsLib.cCommsOperation.PRODUCT_TYPE.B3);

                if (this.TransferOperation == null)
                    {
                        return;
                    }
                    //
                    // Set Connection-Settings
                    //
                    this.TransferOperation.CommSettings = this.CommSettings; 

                    result = TransferOperation.Initialise();
                    //
                    // Reset TransferOperation-Pointer when Connection failed
                    //
                    if (result == false)
                    {
                        // Cancel, no device and relay blocked keep their own tags. Every other
                        // failure code becomes `InitializationFailed`.
                        switch (TransferOperation.OperationResult)
                        {
                            case eResponseCode.CANCEL:
                                this.TransferResult = OperationResultTag.OperationCanceled;
                                break;
                            case eResponseCode.NO_DEVICE_CONNECTION:
                                this.TransferResult = OperationResultTag.NoDeviceConnection;
                                break;
                            case eResponseCode.RELAY_BLOCKED:
                                this.TransferResult = OperationResultTag.RelayBlocked;
                                break;
                            default:
                                this.TransferResult = OperationResultTag.InitializationFailed;
                                break;
                        }
                        // `IsConnectionOpened` is still false at this point, so `CloseConnection`
                        // goes ahead and releases the object.
                        this.CloseConnection();
                    }
            }
            catch( Exception )
            {
                // An exception from construction or `Initialise` is reported as an initialisation
                // failure, and any partly built object is released.
                this.TransferResult = OperationResultTag.InitializationFailed;
                this.CloseConnection();
                    
            }
            if ( result == true )
                 this.IsConnectionOpened = true;
        }

        public void CloseConnection()
        {
            // `&&` binds before `||`, so this returns when the link is open and marked to stay
            // open, or when there is nothing to dispose. For example, open with stay set returns,
            // but open with stay cleared is closed.
            if (this.IsConnectionOpened == true && StayConnectionOpened == true || this.TransferOperation == null)
                return;
            try
            {
                // Errors from `Dispose` are swallowed so that the reference and the open flag are
                // still reset below.
                this.TransferOperation.Dispose();
            }
            catch (Exception)
            { 
            }
            this.TransferOperation = null;

          this.IsConnectionOpened = false;
        }

        void ReceiveCellFrom()
        {
            // The current mode is copied onto the library object before every single cell call.
            // `TransferResult` is not changed here, so `Execute` judges the outcome from
            // `OperationResult`.
            this.TransferOperation.ReferenceByBF06 = this.ReferenceByBF06;
            this.TransferOperation.ReadCellValue(this.CellAddress);
        }

        void DownloadCellTo()
        {
            this.TransferOperation.ReferenceByBF06 = this.ReferenceByBF06;
            // Sends `SendValue` as text to `CellAddress`, using the same mode copy as the read.
            this.TransferOperation.ChangeCellValue(this.CellAddress, this.SendValue);
        }

        /// <summary>
        /// Repeats the transfer while passwords keep being accepted. For example: the first run
        /// gives `PasswordRequired`, so `Enter_Password(false)` is called; `SUCCESS` sets
        /// `PasswordEntered` and the transfer runs again. If a password is asked for once more,
        /// `Enter_Password(true)` is used. Cancel ends the loop with `OperationCanceled`.
        /// </summary>
        void BlockTransferExecute(cCommsOperation.eOperation eOperation, String filePath)
        {
            this.TransferOperation.SubDomainValue = this.SubDomain;
            this.TransferOperation.Operation = eOperation;
            this.TransferOperation.FilePath = filePath;
            this.TransferOperation.ReferenceByBF06 = this.ReferenceByBF06;
            // Starts from `Ok` so that a stale `PasswordEntered` from a previous call cannot keep
            // the loop going.
            this.TransferResult = OperationResultTag.Ok;
            bool worksWithPassword = false;
            do
            {
                TransferOperationExecute( TransferOperation );
                
                if (TransferResult == OperationResultTag.PasswordRequired )
                {
                    eResponseCode result = TransferOperation.Enter_Password(worksWithPassword);
                    DecodeResultCodeOfPasswordEntering(result);

                    if (TransferResult == OperationResultTag.PasswordEntered)
                        worksWithPassword = true;
                }
            }
            while (TransferResult == OperationResultTag.PasswordEntered);
        }

        private void TransferOperationExecute(UpcCommunication upcCommunication)
        { 
            if ( upcCommunication == null )
            {
                this.TransferResult = OperationResultTag.InvalidParameter;
            }

            upcCommunication.Execute(); 

            // Maps library response codes to result tags. Communication errors and unknown codes
            // are both reported as `Failed`.
            switch ( upcCommunication.OperationResult )
            { 
                case eResponseCode.SUCCESS:
                    this.TransferResult = OperationResultTag.Ok;
                    break;

                case eResponseCode.FAIL:
                case eResponseCode.COMMUNICATION_ERROR:
                    this.TransferResult = OperationResultTag.Failed;
                    break;

                case eResponseCode.PASSWORD_REQUIRED:
                    this.TransferResult = OperationResultTag.PasswordRequired;
                    break;

                default:
                    this.TransferResult = OperationResultTag.Failed;
                    break;
            }
        }

        /// <summary>
        /// Only a successful password entry yields `PasswordEntered`, which is the one tag that
        /// repeats the block transfer. Any result other than cancel is reported as
        /// `InvalidParameter`.
        /// </summary>
        private void DecodeResultCodeOfPasswordEntering(eResponseCode responseCode)
        {
            //
            // Set Transferresult depending on dialog result
            //
            switch (responseCode)
            {
                case eResponseCode.SUCCESS:
                    this.TransferResult = OperationResultTag.PasswordEntered;
                    break;
                case eResponseCode.CANCEL:
                    this.TransferResult = OperationResultTag.OperationCanceled;
                    break;
                default:
                    this.TransferResult = OperationResultTag.InvalidParameter;
                    break;
            }
        }
   }

}
