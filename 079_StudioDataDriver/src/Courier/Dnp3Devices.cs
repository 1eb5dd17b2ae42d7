/*
 * Holds DNP3 point entries. A Dnp3Point has an Mpi number, a description and an unfitted flag, and
 * Dnp3PointConfigured adds a Cpi number. The copy constructors duplicate every field, and an Mpi
 * of -1 marks a separator entry rather than a real point.
 */
using System.Runtime.InteropServices;

namespace Studio.Data.Driver.Courier
{
    public class Dnp3Point
    {
        private int mMpi;
        private string mDesc;
        private bool mUnfitted;

        /// <summary>
        /// Copies each field; the description is shared as the same immutable string.
        /// </summary>
        public Dnp3Point(Dnp3Point point)
        {
            mMpi = point.mMpi;
            mDesc = point.mDesc;
            mUnfitted = point.mUnfitted;
        }

        public Dnp3Point(int mpi, string desc)
        {
            mMpi = mpi;
            mDesc = desc;
            // New points start as fitted, and only the Unfitted setter changes that.
            mUnfitted = false;
        }

        public int Mpi
        {
            get { return mMpi; }
        }

        public string MpiString
        {
            get { return mMpi.ToString(); }
        }

        public string Desc
        {
            get { return mDesc; }
        }

        public bool Unfitted
        {
            // The MarshalAs attributes request a one-byte boolean whenever these accessors are
            // called through interop.
            [return:MarshalAs(UnmanagedType.U1)]
            get { return mUnfitted; }
            [param: MarshalAs(UnmanagedType.U1)]
            set { mUnfitted = value; }
        }

        public bool IsSeparator
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                // -1 is reserved for separators, so no real point may use that Mpi.
                return mMpi == -1;
            }
        }
    }

    public class Dnp3PointConfigured : Dnp3Point
    {
        private int mCpi;

        public Dnp3PointConfigured(Dnp3PointConfigured point)
            : base(point)
        {
            mCpi = point.mCpi;
        }

        public Dnp3PointConfigured(int cpi, int mpi, string desc)
            : base(mpi, desc)
        {
            mCpi = cpi;
        }

        public int Cpi
        {
            get { return mCpi; }
            set { mCpi = value;  }
        }

        public string CpiString
        {
            get { return mCpi.ToString(); }
        }
    }
}
