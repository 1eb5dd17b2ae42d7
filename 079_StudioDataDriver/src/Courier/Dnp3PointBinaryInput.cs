/*
 * Configured binary-input point: it holds a class id (2 for a new point) and a source text fixed
 * at construction, which ReadPoint fills from the child's value text.
 */
using Melrovex.Globalization;

namespace Studio.Data.Driver.Courier
{
	public class Dnp3PointBinaryInput: Dnp3PointConfiguredWithClass
	{
		private static int defClassId = 2;

		private string mSource;

		public Dnp3PointBinaryInput(Dnp3PointBinaryInput point)
			: base(point)
		{
			mSource = point.mSource;
		}

		public Dnp3PointBinaryInput(int cpi, int mpi, string desc, string source) :
			base(cpi, mpi, desc, defClassId)
		{
			mSource = source;
		}

		public string Source
		{ 
			get { return mSource; }
		}
	}
}
