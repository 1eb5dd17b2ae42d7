/*
 * Defines a command that writes a set or reset code to one control-input cell through its
 * ACourierCommandControl parent; the static constructor sets SET_COMMAND to 1 and RESET_COMMAND to
 * 2.
 */
using System.Runtime.CompilerServices;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;

using Studio.Data.Library.Device.Connection;

namespace Studio.Data.Driver.Command.Courier
{
    public class ACourierDeviceControlInputCommand : DataDeviceCommand
    {
        public static int SET_COMMAND;
                
        public static int RESET_COMMAND;

        /// <summary>
        /// Cell written by Execute; it stays 0 until CellAddress is set.
        /// </summary>
        private int m_intCellAddress;

        public ACourierDeviceControlInputCommand(ACourierCommandControl pParent, string strName, IConnectionProxy pConnection)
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
                
        /// <summary>
        /// Writes SET_COMMAND or RESET_COMMAND to the control input's cell of the device.
        /// </summary>
        public override bool Execute(int iCommand)
        {
            ACourierCommandControl pCmd = this.Parent as ACourierCommandControl;
            // iCommand is written as given, without checking it against SET_COMMAND or
            // RESET_COMMAND. A parent that is not an ACourierCommandControl, or a nonzero write
            // code, gives false.
            return null != pCmd && pCmd.SetUnsignedIntCellValue(m_intCellAddress, iCommand) == 0;
        }

		public int CellAddress
        {
            get
            {
                return m_intCellAddress;
            }
            set
            {
                m_intCellAddress = value;
            }
        }

        static ACourierDeviceControlInputCommand()
        {
            ACourierDeviceControlInputCommand.RESET_COMMAND = 2;
            ACourierDeviceControlInputCommand.SET_COMMAND = 1;
        }
    }
}
