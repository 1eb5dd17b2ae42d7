/*---------------------------------------------------------------------------*
 *	CIDLib::Studio::Data::Driver::Courier                                    *
 *---------------------------------------------------------------------------*
 *	ACourierEvents2XML.cpp.cs                                                *
 *	This file provides the implementation for class ACourierEvents2XML.      *
 *---------------------------------------------------------------------------*/


using System;
using System.IO;
using System.Xml;
using System.Runtime.InteropServices;
using System.Diagnostics;

using Studio.Data.Driver;
using Studio.Data.Driver.Courier;
using Studio.Data.Driver.File;


namespace Studio.Data.Driver.Courier
{
/// <summary>
/// Writes every event of an ACourierEventFile to an XML file at FilePath combined with FileName.
/// Export writes one element per event; Import reads only the document's root.
/// </summary>
public class ACourierEvents2XML : AFileNamed, IFileExport
{
	/// <summary>
	/// The source of the events, set once in the constructor; it is never null after construction
	/// succeeds.
	/// </summary>
	private ACourierEventFile mEventFile;
	/// <summary>
	/// Holds the writer that Export creates, so the per-event code can reach it.
	/// </summary>
	private XmlWriter mXMLWriter;

/*---------------------------------------------------------------------------*
 *   C O N S T R U C T O R S                                                 *
 *---------------------------------------------------------------------------*/

	public ACourierEvents2XML(ACourierEventFile pFile)
	: base()
	{
		// The flag records that construction got through; if the null check throws first, the
		// finally block disposes the half-built object before the exception leaves.
		bool _ = false;
		try
		{
			if (null == pFile)
			{
				System.Diagnostics.Debug.WriteLine("EventFile Handler is null.");

				throw new Exception("EventFile Handler is null.");
			}
			mEventFile = pFile;
			_ = true;
		}
		finally
		{
			if (false == _)
			{
				Dispose(true);
			}
		}
	}





/*---------------------------------------------------------------------------*
 *   M E T H O D S                                                           *
 *---------------------------------------------------------------------------*/

	[return: MarshalAs(UnmanagedType.U1)]
	public virtual bool Export()
	{
		XmlWriter pWriter;
		// FilePath and FileName come from AFileNamed and must both be set before export; the
		// Debug.Assert only runs in debug builds.
		string pFilePath = Path.Combine(FilePath, FileName);
		Debug.Assert(!String.IsNullOrEmpty(pFilePath));
		XmlWriterSettings pSettings = new XmlWriterSettings();
		pSettings.Indent = true;
		pSettings.IndentChars = "\t";
		pWriter = XmlWriter.Create(pFilePath, pSettings);
		mXMLWriter = pWriter;
		if (null == pWriter)
		{
			Debug.WriteLine("Open file to write failed.");
			return false;
		}
		pWriter.WriteStartDocument();
		DateTime pTime = System.DateTime.Now;
		// The header comment names the wrapped event file, the output file and the local time of
		// export.
		mXMLWriter.WriteComment("Wrapped events file: " + ((AFileNamed) mEventFile).FileName + ", filename: " + FileName + ", time: " + pTime);
		mXMLWriter.WriteStartElement("EventsFile");
		// Each event becomes one Event element with eleven children in a fixed order, from
		// TimeStamp through Details.
		foreach (ACourierEvent pEvent in mEventFile.EventsCollection)
		{
			try
			{
				mXMLWriter.WriteStartElement("Event");
				// XmlConvert.EncodeName escapes characters not allowed in XML names, so "Pump 1"
				// is written as Pump_x0020_1; a null value becomes an empty element.
				mXMLWriter.WriteElementString("TimeStamp", EncodeContentXML(pEvent.TimeStamp));
				mXMLWriter.WriteElementString("HeaderText", EncodeContentXML(pEvent.HeaderText));
				mXMLWriter.WriteElementString("PlantReference", EncodeContentXML(pEvent.PlantReference));
				mXMLWriter.WriteElementString("Model", EncodeContentXML(pEvent.Model));
				mXMLWriter.WriteElementString("Address", EncodeContentXML(pEvent.Address.ToString()));
				mXMLWriter.WriteElementString("Column", EncodeContentXML(pEvent.Column.ToString()));
				mXMLWriter.WriteElementString("Row", EncodeContentXML(pEvent.Row.ToString()));
				mXMLWriter.WriteElementString("ExtendedID", EncodeContentXML(pEvent.ExtendedID.ToString()));
				mXMLWriter.WriteElementString("ExtensionType", EncodeContentXML(pEvent.ExtensionType.ToString()));
				mXMLWriter.WriteElementString("Type", EncodeContentXML(pEvent.Type));
				mXMLWriter.WriteElementString("Details", EncodeContentXML(pEvent.Details));
				mXMLWriter.WriteEndElement();
			}
			catch (Exception e)
			{
				Debug.WriteLine("Error while exporting event file to xml: " + e.ToString());
				// The first event that throws ends the export and returns false; the events
				// already written stay in the output.
				return false;
			}
		}
		// This closes EventsFile, and Close also ends the document and releases the output file.
		mXMLWriter.WriteEndElement();
		mXMLWriter.Flush();
		mXMLWriter.Close();
		return true;
	}





	[return: MarshalAs(UnmanagedType.U1)]
	public virtual bool Import()
	{
		string pFilePath = Path.Combine(FilePath, FileName);
		Debug.Assert(!String.IsNullOrEmpty(pFilePath));
		XmlReader pReader = XmlReader.Create(pFilePath);
		if (null == pReader)
		{
			Debug.WriteLine("Open file to read failed.");
			return false;
		}
		// The event file is emptied before reading, then the reader only moves to the root content
		// and closes, so Import fills in no events.
		mEventFile.Clear();
		pReader.MoveToContent();
		pReader.Close();
		return true;
	}





/*---------------------------------------------------------------------------*
 *   H E L P E R   M E T H O D S                                             *
 *---------------------------------------------------------------------------*/

	private string EncodeContentXML(string str)
	{
		// A null input gives an empty string, so no element value is ever null.
		if (str != null)
			return XmlConvert.EncodeName(str);
		return "";
	}



	private string DecodeContentXML(string str)
	{
		// This reverses EncodeName, for example turning Pump_x0020_1 back into "Pump 1".
		if (str != null)
			return XmlConvert.DecodeName(str);
		return "";
	}





} // End Of ACourierEvents2XML
} // End Of Namespace
