/*
 * Keeps one count of open restricted reads, shared by every instance through a static field, and
 * caps it at ten. IsReadPermited raises the count whenever it grants a restricted read.
 * DecreaseCounter must be called when that read ends; otherwise the count stays raised.
 */
namespace Studio.Data.Driver.File.Modbus
{
	public class AFileRestricted
	{
		public AFileRestricted()
		{
		}

		public void IncreaseCounter()
		{
			mNumberOfReadFiles++;

			System.Diagnostics.Debug.WriteLine("AFileRestricted::IncreaseCounter(): Info: mNumberOfReadFiles = " + mNumberOfReadFiles.ToString());
		}

		public void DecreaseCounter()
		{
			// The guard keeps the count from going below zero when decrements outnumber grants.
			if (mNumberOfReadFiles > 0)
			{
				mNumberOfReadFiles--;

				System.Diagnostics.Debug.WriteLine("AFileRestricted::DecreaseCounter(): Info: mNumberOfReadFiles = " + mNumberOfReadFiles.ToString());
			}
		}

		public bool IsReadPermited(bool readRestricted)
		{
			// With the restriction off, the read is granted without taking a slot, so no
			// DecreaseCounter call is owed for it.
			if (!readRestricted)
			{
				System.Diagnostics.Debug.WriteLine("AFileRestricted::IsReadPermited(): restriction is off;");
				return true;
			}

			if (mNumberOfReadFiles >= 10)
			{
				System.Diagnostics.Debug.WriteLine("AFileRestricted::IsReadPermited(): " +
					"Maximum number of Modbus files is opened [MAX_NUMBER_OF_READ_FILES];");

				return false;
			}

			this.IncreaseCounter();
			return true;
		}

		public static int MAX_NUMBER_OF_READ_FILES = 10;
		protected static int mNumberOfReadFiles = 0;
	}
}
