/*
 * Configured counter point: a class id (2 for a new point), a frozen flag (false for a new point)
 * and a unit fixed at construction. SetPoint sends Frozen to the bridge as 1 or 0, and GetPoint
 * reads any nonzero value as true. FrozenString gives the localized Yes or No.
 */
using System.Text;
using Melrovex.Globalization;
using System.Runtime.InteropServices;

namespace Studio.Data.Driver.Courier
{
	public class Dnp3PointCounter : Dnp3PointConfiguredWithClass
	{
		private static int defClassId = 2;
		private static bool defFrozen = false;

		private bool mFrozen;
		private string mUnit;

		public Dnp3PointCounter(Dnp3PointCounter point)
			: base(point)
		{
			mFrozen = point.mFrozen;
			mUnit = point.mUnit;
		}

		public Dnp3PointCounter(int cpi, int mpi, string desc, string unit) :
			base(cpi, mpi, desc, defClassId)
		{
			mFrozen = defFrozen;
			mUnit = unit;
		}

		public bool Frozen
		{ 
			// Marshalled as a one-byte boolean when called across interop.
			[return: MarshalAs(UnmanagedType.U1)]
			get { return mFrozen; }
			[param: MarshalAs(UnmanagedType.U1)]
			set { mFrozen = value; } 
		}

		public string FrozenString
        {
            get 
            {
                if (mFrozen == true)
                {
                    return LanguageResources.GetString("Yes");
                }
                else
                {
                    return LanguageResources.GetString("No");
                }
            }
        }

		public string Unit
		{ 
			get { return mUnit; }
		}
	}
}
