/*
 * Configured analog-input point. On top of the class it holds a deadband, a display mode, a unit
 * and scaling group fixed at construction, and the deadband's minimum, maximum and step. A new
 * point starts with class 2, display 2, deadband 0 and the default limits until SetLimits replaces
 * them; ACourierDNPSetting.ReadPoint does this from the child's descriptor. Deadband and Display
 * are the fields SetPoint and GetPoint exchange with the bridge. The copy constructor duplicates
 * every field.
 */
using System;
using System.Text;
using Melrovex.Globalization;

namespace Studio.Data.Driver.Courier
{
	public class Dnp3PointAnalogInput : Dnp3PointConfiguredWithClass
	{
		private static int defClassId = 2;
		private static int defDisplayId = 2;
		private static float defDeadband = 0.0f;
		/// <summary>
		/// Limits that stay in place until SetLimits is called.
		/// </summary>
		private static float defMin = 1e-20f;
		private static float defMax = 9e+20f;
		private static float defStep = 0.0f;

		private float mDeadband;
		private float mMin;
		private float mMax;
		private float mStep;
		private int mDisplayId;
		private string mUnit;
		private string mScalingGroup;

		public Dnp3PointAnalogInput(Dnp3PointAnalogInput point)
			: base(point)
		{
			mDeadband = point.mDeadband;
			mMin = point.mMin;
			mMax = point.mMax;
			mStep = point.mStep;
			mDisplayId = point.mDisplayId;
			mUnit = point.mUnit;
			mScalingGroup = point.mScalingGroup;
		}

		public Dnp3PointAnalogInput(int cpi, int mpi, string desc, string unit, string scalingGroup) :
			base(cpi, mpi, desc, defClassId)
		{
			mDeadband = defDeadband;
			mMin = defMin;
			mMax = defMax;
			mStep = defStep;
			mDisplayId = defDisplayId;
			// ReadPoint passes the child's value text as the scaling group.
			mUnit = unit;
			mScalingGroup = scalingGroup;
		}

		/// <summary>
		/// Limits and step of the deadband, as the data model gives them.
		/// </summary>
		public void SetLimits(float min, float max, float step)
		{
			// Stored as given: neither the order of min and max nor the current deadband is
			// checked.
			mMin = min;
			mMax = max;
			mStep = step;
		}

		public string Unit
		{
			get { return mUnit; }
		}

		public float Deadband
		{
			get { return mDeadband; }
			set { mDeadband = value; }
		}

		public string DeadbandString
        {
            // Formatted by AmendFloat, so 0.1 reads as "0.1" in any culture.
            get { return AmendFloat(mDeadband); }
        }

		public float Min
		{ 
			get { return mMin; }
		}

		public float Max
		{ 
			get { return mMax; }
		}

		public float Step
		{ 
			get { return mStep; }
		}

		public int Display
		{ 
			get { return mDisplayId; }
			set { mDisplayId = value; }
		}

		public string DisplayString
        {
            get
            {
                int val = mDisplayId;
                // Only 0, 1 and 2 have texts; any other id gives an empty string.
                switch (val)
                {
                    case 0:
                        return LanguageResources.GetString("DisplayNormalised");
                    case 1:
                        return LanguageResources.GetString("DisplayPrimary");
                    case 2:
                        return LanguageResources.GetString("DisplaySecondary");
                    default:
                        break;
                }

                return String.Empty;
            }
        }

		public string ScalingGroup
		{ 
			get { return mScalingGroup; }
		}
	}
}
