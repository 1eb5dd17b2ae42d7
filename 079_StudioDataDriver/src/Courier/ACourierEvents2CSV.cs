/*
 * Exports the events of an ACourierEventFile to semicolon-separated text and imports them back.
 * Each event is one line with eleven fields in a fixed order. Texts holding ';' or starting with
 * '"' are quoted, and newlines in Details are written as '#'. Import clears the event file's list
 * and adds one event per non-empty line, using defaults for missing fields. The Unix time is not
 * among the fields.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Diagnostics;
using Studio.Data.Driver.File;
using System.Collections;
using System.Runtime.InteropServices;
using Microsoft.VisualBasic.FileIO;


namespace Studio.Data.Driver.Courier
{
    public class ACourierEvents2CSV : AFileNamed, IFileExport
    {
		#region public members

		#region ctor/dctor

		/// <summary>
		/// A null file throws; the base is disposed before the exception leaves the constructor.
		/// </summary>
		public ACourierEvents2CSV(ACourierEventFile pFile)
        {
			bool InitSucceeded = false;

			try
			{
				if(null == pFile)
				{
					Debug.WriteLine("EventFile Handler is null.");
					throw(new System.Exception("EventFile Handler is null."));
				}
				mEventFile = pFile;
				InitSucceeded = true;
			}
			finally
			{
				if(!InitSucceeded) base.Dispose(true);
			}
        }
		#endregion

		#region implementation of CML interface
		[return: MarshalAs(UnmanagedType.U1)]
        public virtual bool Export()
        {
			string sFileNameRes = 	System.IO.Path.Combine(this.FilePath, this.FileName);
			byte bIsValidName = (byte) ((String.IsNullOrEmpty(sFileNameRes) ? 0 : 1));
			Debug.Assert(bIsValidName != 0);

			// Creates or overwrites the file, writing UTF-8 text.
			StreamWriter streamWriter = new System.IO.StreamWriter(sFileNameRes);
			mStreamWriter = streamWriter;
			if(null == streamWriter)
			{
				Debug.Fail("Open file to write failed.");
				return false;
			}

			bool bSucceeded = true;
			// The enumerator is disposed in the finally block, whether or not a write fails.
			IEnumerator enumerator = mEventFile.EventsCollection.GetEnumerator();
			try
			{
				while(enumerator.MoveNext()) 
				{ 
					ACourierEvent courierEvent = (ACourierEvent)enumerator.Current;
					try
					{
						// Field order must match the indexes in Import. A text field holding ';' is
						// quoted, so it is read back as one field.
						mStreamWriter.Write(Quote(courierEvent.TimeStamp));
						mStreamWriter.Write(";");
						mStreamWriter.Write(Quote(courierEvent.HeaderText));
						mStreamWriter.Write(";");
						mStreamWriter.Write(Quote(courierEvent.PlantReference));
						mStreamWriter.Write(";");
						mStreamWriter.Write(Quote(courierEvent.Model));
						mStreamWriter.Write(";");
						mStreamWriter.Write(courierEvent.Address.ToString());
						mStreamWriter.Write(";");
						mStreamWriter.Write(courierEvent.Column.ToString());
						mStreamWriter.Write(";");
						mStreamWriter.Write(courierEvent.Row.ToString());
						mStreamWriter.Write(";");
						mStreamWriter.Write(courierEvent.ExtendedID.ToString());
						mStreamWriter.Write(";");
						mStreamWriter.Write(courierEvent.ExtensionType.ToString());
						mStreamWriter.Write(";");
						mStreamWriter.Write(Quote(courierEvent.Type));
						mStreamWriter.Write(";");
						mStreamWriter.Write(Quote(courierEvent.Details.Replace('\n', '#')));
						mStreamWriter.Write("\n");
					} 
					catch(Exception ex) 
					{
						Debug.Fail("Error while exporting event file to cvs: " + ex.ToString());
						bSucceeded = false;
						break;
					}
				} 
			}
			finally
			{
				IDisposable disposable = enumerator as IDisposable;
				if(disposable != null)
				{
					disposable.Dispose();
				}
			}
			mStreamWriter.Close();
			return bSucceeded;
        }

		[return: MarshalAs(UnmanagedType.U1)]
        public virtual bool Import()
        {
			string sFileNameRes = 	System.IO.Path.Combine(this.FilePath, this.FileName);
			byte bIsOpened = (byte) ((String.IsNullOrEmpty(sFileNameRes) ? 0 : 1));
			Debug.Assert(bIsOpened != 0);

			// The reader is opened before the list is cleared, so a file that cannot be opened
			// throws and leaves the events as they were.
			StreamReader streamReader = new StreamReader(sFileNameRes);
			if(null == streamReader)
			{
				Debug.Fail("Open file to read failed.");
				return false;
			}

			mEventFile.Clear();
			string line;
			string[] line_arr;

			if(streamReader.Peek() >= 0)
			{
				do 
				{
					line = streamReader.ReadLine();
					// continue inside do-while jumps to the Peek test, so a blank line only skips
					// that line.
					if((null == line) || (String.Empty == line))
					{ 
						continue;
					}
					else
					{
						// A field in quotes is read as one field, with its doubled quotes as one.
						using (TextFieldParser fields = new TextFieldParser(new StringReader(line)) { HasFieldsEnclosedInQuotes = true, TrimWhiteSpace = false })
						{
							fields.SetDelimiters(";");
							// The line a;"b;c";d gives three fields: a, b;c and d.
							line_arr = fields.ReadFields();
						}
					}
					//--------------------------------------------------------------
					// fill member data 
					//--------------------------------------------------------------
					ACourierEvent courierEvent = new ACourierEvent();
					courierEvent.TimeStamp		= GetElement(line_arr, 0, string.Empty);
					courierEvent.HeaderText		= GetElement(line_arr, 1, string.Empty);
					courierEvent.PlantReference	= GetElement(line_arr, 2, string.Empty);
					courierEvent.Model			= GetElement(line_arr, 3, string.Empty);
					// A missing field reads as 0. A field that is present but not a number throws
					// FormatException out of Import, after the earlier lines' events were added.
					courierEvent.Address		= Convert.ToInt32(GetElement(line_arr, 4, "0"));
					courierEvent.Column			= Convert.ToInt32(GetElement(line_arr, 5, "0"));
					courierEvent.Row			= Convert.ToInt32(GetElement(line_arr, 6, "0"));
					courierEvent.ExtendedID		= Convert.ToInt32(GetElement(line_arr, 7, "0"));
					courierEvent.ExtensionType	= Convert.ToInt32(GetElement(line_arr, 8, "0"));
					courierEvent.Type			= GetElement(line_arr, 9, string.Empty);
					//---------------------------------------------------------
					// the '#' char replaces the newline in the details string.
					//---------------------------------------------------------
					courierEvent.Details		=
						GetElement(line_arr, 10, string.Empty).Replace('#', '\n');
					// Adds through the IList that ACourierEventFile exposes, so the events go into
					// its managed list.
					mEventFile.EventsCollection.Add(courierEvent);
				} 
				while (streamReader.Peek() >= 0);
			}

			streamReader.Close();
			return true;
        }
		#endregion
		#endregion
		#region protected members
		#endregion
		#region private members
		private ACourierEventFile mEventFile;
		private StreamWriter mStreamWriter;
		#endregion
		#region private members
		private string  GetElement(string[] arr, int index, string defaultValue)
		{
			// Asking for index 10 from a 9-field line returns the default value, and so does a
			// null array.
			if ((arr != null) && (index >=0) && (index < arr.Length))
			{
				return arr[index];
			}

			return defaultValue;
		}

		/// <summary>
		/// A text holding ';', or starting with '"', is written in quotes with its quotes doubled;
		/// any other text is written as it is.
		/// </summary>
		private static string Quote(string text)
		{
			// a;b becomes "a;b" and "x becomes """x". Text such as ab, or a"b with no ';', is
			// returned unchanged.
			if ((null == text) || ((text.IndexOf(';') < 0) && !text.StartsWith("\"")))
			{
				return text;
			}
			return "\"" + text.Replace("\"", "\"\"") + "\"";
		}
		#endregion
	}
}
