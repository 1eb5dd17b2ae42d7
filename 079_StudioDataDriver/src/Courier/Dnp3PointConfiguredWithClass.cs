/*
 * Base for point kinds that carry a class id. The id is set at construction, copied by the copy
 * constructor, and changed through Class, which ACourierDNPSetting's SetPoint and GetPoint
 * exchange with the bridge. ClassString turns the id into a localized text, and AmendFloat gives
 * derived classes a culture-independent float format.
 */
using System;
using System.Text;
using Melrovex.Globalization;

namespace Studio.Data.Driver.Courier
{
	public class Dnp3PointConfiguredWithClass : Dnp3PointConfigured
	{
		protected int mClassId;

		public Dnp3PointConfiguredWithClass(Dnp3PointConfiguredWithClass point)
			: base(point)
		{
			mClassId = point.mClassId;
		}

		public Dnp3PointConfiguredWithClass(int cpi, int mpi, string desc, int classId) :
			base(cpi, mpi, desc)
		{
			mClassId = classId;
		}

        /// <summary>
        /// A float as shown in the point lists: its shortest text, with a dot.
        /// </summary>
        protected static string AmendFloat(float value)
        {
            // Round-trip format with the invariant culture: 0.1f gives "0.1" and 1e-20f gives
            // "1E-20".
            return value.ToString("R", System.Globalization.CultureInfo.InvariantCulture);
        }

        public int Class
        {
            get { return mClassId; }
            set { mClassId = value; }
        }

        public string ClassString
        {
            get
            {
                // Ids 0 to 3 have texts; any other id gives an empty string.
                switch (mClassId)
                {
                    case 0:
                        return LanguageResources.GetString("ClassDisabled");
                    case 1:
                        return LanguageResources.GetString("Class1");
                    case 2:
                        return LanguageResources.GetString("Class2");
                    case 3:
                        return LanguageResources.GetString("Class3");
                    default:
                        return String.Empty;
                }
            }
        }
	}
}
