using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace Studio.Data.Driver.Iec103
{
	public class Iec103Utilities
	{
		public static string formatDate;

		public static string formatDay;

		public static string formatMonth;

		public static string formatYear;

		public static string formatDayCompatible;

		public static string formatMonthCompatible;

		public static string formatYearCompatible;

		public static string formatTime;

		public static string formatHour;

		public static string formatMinute;

		public static string formatSecond;

		public static string formatHourCompatible;

		private static string mDateFormatPostfix;

		private static string mTimeFormatPostfix;

		private static ValueType mMinDateTime;

		static Iec103Utilities()
		{
			formatDate = "dd.mm.yy";
			formatDay = "dd";
			formatMonth = "mm";
			formatYear = "yy";
			formatDayCompatible = "dd";
			formatMonthCompatible = "MM";
			formatYearCompatible = "yy";
			formatTime = "HH.mm.ss";
			formatHour = "hh";
			formatMinute = "mm";
			formatSecond = "ss";
			formatHourCompatible = "HH";
			mDateFormatPostfix = string.Empty;
			mTimeFormatPostfix = string.Empty;
			// The setter turns null into DateTime.MinValue, so the property never starts out null.
			MinDateTime = null;
		}

		public static string DateFormatPostfix => mDateFormatPostfix;

		public static string TimeFormatPostfix => mTimeFormatPostfix;

		public static ValueType MinDateTime
		{
			get
			{
				return mMinDateTime;
			}
			set
			{
				// Any non-null value is stored as it is, boxed in a ValueType.
				if (null != value)
				{
					mMinDateTime = value;
				}
				else
				{
					mMinDateTime = DateTime.MinValue;
				}
			}
		}

		public static string Iec103GetDateFormat(string format)
		{
			// The format is kept only if it has exactly 8 characters containing dd, mm and yy. For
			// example, "yy.mm.dd" is kept, while "dd.mm.yyyy" (10 characters) falls back to
			// "dd.mm.yy".
			if (!string.IsNullOrEmpty(format) && format.Length == 8)
			{
				if (format.Contains(formatDay) && format.Contains(formatMonth) && format.Contains(formatYear))
				{
					return format;
				}
				return formatDate;
			}
			return formatDate;
		}

		/// <summary>
		/// The .NET date of an IEC 103 date text, as the .NET bridge reads it; the format part of
		/// the text is kept as DateFormatPostfix.
		/// </summary>
		public static DateTime Iec103StringDateToDotNETDataTime(string value)
		{
			DateTime date = IEC103DotNetDriver.Utils.Iec103Utilities.Iec103StringDateToDotNETDataTime(value);
			mDateFormatPostfix = IEC103DotNetDriver.Utils.Iec103Utilities.DateFormatPostfix;
			return date;
		}

		public static string Iec103GetTimeFormat(string format)
		{
			if (string.IsNullOrEmpty(format))
			{
				return formatTime;
			}
			// The check is case-sensitive for "hh" and "mm". For example, "hh:mm" is kept, but
			// "HH:mm" falls back to formatTime.
			if (format.Contains(formatHour) && format.Contains(formatMinute))
			{
				return format;
			}
			return formatTime;
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool CanAllocateEnoughMemory(int mbSizeToAllocate, int chunksCount)
		{
			// A size of zero or less skips the test and returns false without allocating.
			bool flag = ((0 < mbSizeToAllocate) ? true : false);
			if (flag)
			{
				System.Diagnostics.Trace.WriteLine(string.Format("Test memory allocation started: size to allocate (MB): {0}, chunks count: {1}.", (object)mbSizeToAllocate, (object)chunksCount));
				// A collection before measuring keeps garbage from earlier work out of the
				// reading.
				GC.Collect();
				GC.WaitForPendingFinalizers();
				int privateMemorySize = System.Diagnostics.Process.GetCurrentProcess().PrivateMemorySize;
				System.Diagnostics.Trace.WriteLine(string.Format("Collected memory size used by process: {0} (MB) - before test.", (object)(privateMemorySize / 1232896)));
				List<byte[]> list = new List<byte[]>();
				try
				{
					// Each chunk is size/chunks MB in bytes. For example, 100 MB in 4 chunks gives
					// 26214400 bytes per chunk.
					int num = (int)((double)mbSizeToAllocate / (double)chunksCount * 1024.0 * 1024.0);
					for (int i = 0; i < chunksCount; i++)
					{
						byte[] item = new byte[num];
						list.Add(item);
						int num2 = i + 1;
						System.Diagnostics.Trace.WriteLine($"Test allocation {num2}/{chunksCount} chunk of memory succeed.");
					}
					// Returning from inside try still runs finally, which logs the result and
					// frees the test chunks.
					return flag;
				}
				catch (OutOfMemoryException ex)
				{
					// Running out of memory is the expected failure; it is logged and reported as
					// false.
					flag = false;
					System.Diagnostics.Trace.WriteLine(ex.Message);
				}
				finally
				{
					(list as IDisposable)?.Dispose();
					string arg = ((!flag) ? "failed." : "succeeded.");
					System.Diagnostics.Trace.WriteLine("Test memory allocation " + arg);
					// Collecting again returns the test chunks to the runtime once the list is no
					// longer held.
					GC.Collect();
					GC.WaitForPendingFinalizers();
				}
			}
			return flag;
		}
	}
}
