/*
 * Defines an SCL command that writes one fixed integer value to one device cell through its
 * ACourierCommandControl parent. LoadSclCommands creates one such command for SwitchBank and sets
 * its address and value.
 */
using System.Runtime.CompilerServices;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;

using Studio.Data.Library.Device.Connection;

namespace Studio.Data.Driver.Command.Courier
{
    public class ACourierDeviceCommandScl : ADeviceCommandScl
    {
        private int mCellAddress;

        private int mCellValue;

        /// <summary>
        /// Address and value stay 0 until CellAddress and CellValue are set.
        /// </summary>
        public ACourierDeviceCommandScl(ACourierCommandControl pParent, string strName, IConnectionProxy pConnection)
        : base(pParent, strName, pConnection)
        {
            mCellAddress = 0;
            mCellValue = 0;
        }
        
		/// <summary>
		/// The finally makes the base Dispose run even if Managed throws; Managed does no work of
		/// its own.
		/// </summary>
		[HandleProcessCorruptedStateExceptions]
        protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool bDispose)
        {
            if (bDispose)
            {
                try
                {
                    Managed();
                }
                finally
                {
                    base.Dispose(true);
                }
            }
            else
            {
                base.Dispose(false);
            }
        }
        
		private void Managed()
        {
        }
        
        /// <summary>
        /// Writes the command's value to its cell of the device.
        /// </summary>
        public override bool Execute(int iCommand)
        {
            // iCommand is ignored. The result is false when the parent is not an
            // ACourierCommandControl or when the cell write returns a nonzero code.
            ACourierCommandControl pCmd = this.Parent as ACourierCommandControl;
            return null != pCmd && pCmd.SetUnsignedIntCellValue(mCellAddress, mCellValue) == 0;
        }

		public int CellAddress
        {
            get
            {
                return mCellAddress;
            }
            set
            {
                mCellAddress = value;
            }
        }
        
		public int CellValue
        {
            get
            {
                return mCellValue;
            }
            set
            {
                mCellValue = value;
            }
        }
    }
}
