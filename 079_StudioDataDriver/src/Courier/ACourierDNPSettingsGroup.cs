/*
 * Represents a group node in the DNP settings tree. Visible combines fixed rules on the item id
 * with the bridge's own visibility flag for the item. The parameterless constructor builds a root
 * node named "root" with both ids at -1.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.ExceptionServices;
using Studio.Data.Driver.File;

namespace Studio.Data.Driver.Courier
{
	public class ACourierDNPSettingsGroup : ASettingsGroup
	{
		int mlFileId;
		int mlItemId;
		Dnp3Version mFileVersion;

		public ACourierDNPSettingsGroup(String sName, int lFileId, int lItemId, Dnp3Version fileVersion)
		{
			mlFileId = lFileId;
			mlItemId = lItemId;
			mFileVersion = fileVersion;
			bool InitSucceeded = false;
			try {
				Name = sName;
				InitSucceeded = true;
			} finally {
				if(!InitSucceeded) base.Dispose(true);
			}
		}

		public ACourierDNPSettingsGroup()
		{
			mlFileId = -1;
			mlItemId = -1;
			bool InitSucceeded = false;
			try {
				Name = "root";
				InitSucceeded = true;
			} finally {
				if(!InitSucceeded) base.Dispose(true);
			}
		}

        public override int Column
        {
            get { return -1;}
        }

        /// <summary>
        /// Unknown version: always visible, without asking the bridge. V1: only item 1 can be
        /// visible. V3: ids 22 to 32 are hidden, so 25 is hidden while 33 goes on to the bridge.
        /// Otherwise a 0 from the bridge hides the group.
        /// </summary>
        public override bool Visible
        {
			[return: MarshalAs(UnmanagedType.U1)]
			get
			{
				switch(mFileVersion) 
				{   
					case Dnp3Version.Dnp3Unknown:
						return true;

					case Dnp3Version.Dnp3V1:
						if(mlItemId != 1) return false;
						break;

					case Dnp3Version.Dnp3V3:	// Points offset group is not 
						if(mlItemId >= 22 && // relevant for DNP V3
							mlItemId <= 32)
							{
								return false;
							}
						break;

					default:
						break;
				}

				if(0 == ACourierDNPDll.CourierDnpIsItemVisible(mlItemId, mlFileId))
				{
					return false;
				}

				return true;
			}
        }

		[HandleProcessCorruptedStateExceptions]
		protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool bDisposing)
		{
			if (bDisposing)
			{
				try {
				} finally {
					base.Dispose(true);
				}
			}
			else
			{
				base.Dispose(false);
			}
		}
	}
}
