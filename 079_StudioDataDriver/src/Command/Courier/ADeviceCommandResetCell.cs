/*
 * Represents one reset-cell command of a Courier device. Executing it asks the native library to
 * reset the cell at RealColumn and RealRow, while ResetCellID and CellValue are only stored for
 * callers. The DEBUG define keeps the failure log in every build.
 */
#define DEBUG
using System.Diagnostics;
using System.Runtime.CompilerServices;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;

using Studio.Data.Driver.Courier;
using Studio.Data.Library.Device.Connection;

namespace Studio.Data.Driver.Command.Courier
{
    public class ADeviceCommandResetCell : DataDeviceCommand
    {
        /// <summary>
        /// Stored for callers; Execute uses neither this nor CellValue.
        /// </summary>
        private int m_ResetCellID;
        
        /// <summary>
        /// Column and row passed to CFWResetCell; both stay 0 until set.
        /// </summary>
        private int m_iRealColumn;
        
        private int m_iRealRow;
        
        private string m_strCellValue;

        public ADeviceCommandResetCell(ACourierCommandControl pParent, string strName, IConnectionProxy pConnection)
        : base(pParent, strName, pConnection)
        {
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
        
		public int ResetCellID
        {
            get
            {
                return this.m_ResetCellID;
            }
            set
            {
                this.m_ResetCellID = value;
            }
        }
        
		public int RealColumn
        {
            get
            {
                return this.m_iRealColumn;
            }
            set
            {
                this.m_iRealColumn = value;
            }
        }
        
		public int RealRow
        {
            get
            {
                return this.m_iRealRow;
            }
            set
            {
                this.m_iRealRow = value;
            }
        }
        
		public string CellValue
        {
            get
            {
                return this.m_strCellValue;
            }
            set
            {
                this.m_strCellValue = value;
            }
        }
        
		/// <summary>
		/// iCommand is ignored. A nonzero library code is logged and gives false; 0 gives true.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public override bool Execute(int iCommand)
        {
            int num = ACourierFileDll.CFWResetCell(this.RealColumn, this.RealRow);
            bool result;
            if (0 != num)
            {
                int num2 = num;
                Debug.WriteLine("Execute(): CFWResetCell() failed. Error: " + num2.ToString());
                result = false;
            }
            else
            {
                result = true;
            }
            return result;
        }
    }
}
