/*
 * Provides a parallel-port connection proxy that does no library setup. Test returns true, and
 * Setup and SetParam return 0 without acting. The constructor only writes a default password when
 * the stored one is empty. Unlike the Ethernet and modem proxies, this one attaches no association
 * helper.
 */
using Studio.Data.Model.Configuration.Connection;
using Studio.Data.Library;
using Studio.Data.Library.Device.Connection;

namespace Studio.Data.Driver.Iec103
{
    public class Iec103ParallelConnectionProxy : ParallelConnectionProxy
    {
        #region Member variables...
        private string m_strPassword;
        #endregion Member variables...

        protected int SetParam(string strName, string strValue)
        {
            return 0;
        }

        #region Feature access methods...
        public  Iec103ParallelConnectionProxy(DataParallelConnection element) : base(element)
        {
            if (string.IsNullOrEmpty(TypedData.Password)) TypedData.Password = "AAAA";
        }

		public override int ProtocolType
		{
			get
			{
				return 3;
			}
		}

		[return: global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.U1)]
		public override bool Test()
		{
			return true;
		}
		
		public override int Setup()
		{
			return 0;
		}
		#endregion Feature access methods...
    }
}
