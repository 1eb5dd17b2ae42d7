using System.Runtime.ExceptionServices;
using Studio.Data.Driver.File;
using Studio.Data.Model;
using Studio.Data.Library;
using System.Threading;

namespace Studio.Data.Driver.Courier
{
    /// <summary>
    /// Courier MCL file that also maps switch-active-bank result codes onto IEC 61850 operation
    /// results.
    /// </summary>
    public class ACourierBinaryMclFile : ACourierBinaryFile, IIEC61850OperationResultTranslator
    {
        /// <summary>
        /// Active settings subdomain for Mcl
        /// </summary>
        public static int MclActiveBankSubdomain = 0;

        /// <summary>
        /// Inactive settings subdomain for Mcl
        /// </summary>
        public static int MclInactiveBankSubdomain = 1;

        /// <summary>
        /// active logic bank cell value
        /// </summary>
        public static int MclSwitchActiveBankCell = 6405;

        /// <summary>
        /// active logic bank cell index
        /// </summary>
        public static int MclSwitchActiveBankIndex = 1;

        Thread mProgressThread;

        //---------------Construction-------------------

        /// <summary>
        /// Default constructor
        /// </summary>
        public ACourierBinaryMclFile ()
		{
            mProgressThread = null;
		}

        /// <summary>
        /// User denial, general failure, write-confirm errors and unknown codes all fall through to
        /// IEC61850_FAILURE. Only Done and CommandOK count as success, and they map to two
        /// different success values.
        /// </summary>
        public virtual IEC61850OperationResult TranslateResultCode(int code)
        {
            switch ((eCourierSwitchActiveBankErr)code)
            {
                case eCourierSwitchActiveBankErr.eCourierSwitchABErrDone:
                    return IEC61850OperationResult.Ok;

                case eCourierSwitchActiveBankErr.eCourierSwitchABErrUserDenied:
                    break;

                case eCourierSwitchActiveBankErr.eCourierSwitchABErrDialogBoxesOff:
                    return IEC61850OperationResult.NotAuthorized;

                case eCourierSwitchActiveBankErr.eCourierSwitchABGeneralFailure:
                    break;

                case eCourierSwitchActiveBankErr.eCourierSwitchABErrChangeValue:
                    return IEC61850OperationResult.DeviceFailure;

                case eCourierSwitchActiveBankErr.eCourierSwitchABErrWriteConfirm:
                    break;

                case eCourierSwitchActiveBankErr.eCourierSwitchABErrCommandOK:
                    return IEC61850OperationResult.Success;
            }

            return IEC61850OperationResult.Failure;
        }

        /// <summary>
        /// Switches the banks of the device: writes the switch index to the given cell of the
        /// device. Returns the bridge's result (0 when done).
        /// </summary>
        public unsafe int SwitchCell(int cellAddress)
        {
            byte* data = stackalloc byte[4];
            for (int i = 0; i < 4; i++)
            {
                data[i] = (byte)(MclSwitchActiveBankIndex >> (8 * i));
            }
            CourierValue courierValue = new CourierValue();
            courierValue.type = CFWDataType.CFW_TYPE_VALUE_UDWORD;
            courierValue.size = 4;
            courierValue.data = data;
            return ACourierFileDll.CFWSetOnlineValue(cellAddress, &courierValue, 1);
        }

        #region File operations

        /// <summary>
        /// Reads the active bank of the device into the file.
        /// </summary>
        public override int Download()
        {
            Domain = (int)eCourierDomain.MCL;
            Subdomain = MclActiveBankSubdomain;
            return ExtractFromDevice();
        }

        /// <summary>
        /// Reads the inactive bank of the device into the file.
        /// </summary>
        public virtual int DownloadInactive()
        {
            Domain = (int)eCourierDomain.MCL;
            Subdomain = MclInactiveBankSubdomain;
            return ExtractFromDevice();
        }

        /// <summary>
        /// Writes the file to the inactive bank of the device.
        /// </summary>
        public override int Upload()
        {
            Domain = (int)eCourierDomain.MCL;
            Subdomain = MclInactiveBankSubdomain;
            return SendToDevice();
        }

        /// <summary>
        /// Nothing of its own to free; it only forwards to the base under corrupted-state handling.
        /// </summary>
        [HandleProcessCorruptedStateExceptions]
        protected override void Dispose(bool disposing)
        {
			if (disposing)
			{
				//Managed resources will be released automacticaly :-)
				try
				{
					;
				}
				finally
				{
					base.Dispose(disposing);
				} 
			}
			else
			{
				//Unmanaged resources only :-)
				try
				{
					;
				}
				finally
				{
					base.Dispose(disposing); 
				} 
			}
        }
        #endregion
    }
}
