/*
 * Configured binary-output point with no class id, so SetPoint sends only its master index.
 */
namespace Studio.Data.Driver.Courier
{
	public class Dnp3PointBinaryOutput : Dnp3PointConfigured
	{

		public Dnp3PointBinaryOutput(Dnp3PointBinaryOutput point)
			: base(point)
		{
		}

		public Dnp3PointBinaryOutput(int cpi, int mpi, string desc) : 
			base(cpi, mpi, desc)
		{
		}
	}
}
