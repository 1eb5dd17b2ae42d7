/*
 * Base for disturbance-record files. It keeps the records in a list along with a COMTRADE format
 * and an error code, and reads a record's timestamp from its text file. ReadDateTime joins the
 * inherited FilePath and FileName and finds the date line from the channel count on the file's
 * second line. It then normalises that line and parses it, and any failure yields the default
 * DateTime. Dispose releases the list before the base class.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Runtime.ExceptionServices;

namespace Studio.Data.Driver.File;


#nullable disable
public abstract class AFileDR : AFileTyped
{
  private List<IDisturbance> m_pCollection;
  private string m_strSingleFilePrefix;
  protected AFileDR.ComTradeFormat m_ComTradeFormat;
  protected int m_ErrorCode;
  private string m_strUserComment;

  public abstract int WriteSingleDR(IDisturbance pDR, bool bExtract);

  protected AFileDR()
  {
    this.m_ComTradeFormat = AFileDR.ComTradeFormat.Format_Init;
    bool flag = false;
    try
    {
      this.m_pCollection = new List<IDisturbance>();
      this.m_strSingleFilePrefix = string.Empty;
      flag = true;
    }
    finally
    {
      // If the list can't be set up, the base is disposed at once, so a half-built object releases
      // what the base holds.
      if (!flag)
        base.Dispose(true);
    }
  }

  private void ReleaseCollection()
  {
    (this.m_pCollection as IDisposable)?.Dispose();
    this.m_pCollection = (List<IDisturbance>) null;
  }

  [Browsable(false)]
  public virtual List<IDisturbance> Collection => this.m_pCollection;

  [Browsable(false)]
  public string SingleFilePrefix
  {
    get => this.m_strSingleFilePrefix;
    set => this.m_strSingleFilePrefix = value;
  }

  [Browsable(false)]
  public int FileFormatAsInt
  {
    get => (int) this.m_ComTradeFormat;
    set => this.m_ComTradeFormat = (AFileDR.ComTradeFormat) value;
  }

  [Browsable(false)]
  public abstract string FileFormatAsText { set; }

  [Browsable(false)]
  public int ErrorCode => this.m_ErrorCode;

  [Browsable(false)]
  public virtual string UserComment
  {
    get => this.m_strUserComment;
    set => this.m_strUserComment = value;
  }

  public virtual bool IsFileSupported() => true;

  public virtual DateTime ReadDateTime()
  {
    string dateText = string.Empty;
    int dateLineIndex = -1;
    int lineIndex = 0;
    string filePath = Path.Combine(this.FilePath, this.FileName);
    System.Exception exception = (System.Exception) null;
    if (System.IO.File.Exists(filePath))
    {
      StreamReader streamReader = new StreamReader((Stream) new FileStream(filePath, FileMode.Open, FileAccess.Read));
      try
      {
        string line;
        while ((line = streamReader.ReadLine()) != null)
        {
          if (lineIndex == 1)
          {
            string[] fields = line.Split(new char[1]{ ',' });
            if (fields.Length > 0)
            {
              // A count that is not a number throws here and ends the reading through the catch
              // below, leaving the date text empty.
              dateLineIndex = int.Parse(fields[0]);
              if (dateLineIndex > 0)
                dateLineIndex += 6;
              else
                dateLineIndex = -1;
            }
          }
          if (lineIndex == dateLineIndex)
            dateText = line.Trim();
          ++lineIndex;
        }
      }
      catch (System.Exception ex)
      {
        exception = ex;
        Debug.WriteLine("Studio::Data::Driver::File::AFileDR::ReadDateTime(): " + "Exception occurred and silently consumed. Message:");
        Debug.WriteLine("Studio::Data::Driver::File::AFileDR::ReadDateTime(): " + exception.Message);
      }
      // The reader is closed both after a full read and after a caught exception.
      streamReader?.Close();
      // Separators become spaces, and a fraction longer than three digits loses its last three
      // characters. For example, "12/03/2020,10:20:30.123456" becomes "12 03 2020 10 20 30 123",
      // which parses as 12 March 2020, 10:20:30.123.
      dateText = dateText.Trim().Replace('/', ' ').Replace(':', ' ').Replace('.', ' ').Replace(',', ' ');
      int lastSpace = dateText.LastIndexOf(' ');
      if (lastSpace > 0 && dateText.Length - lastSpace > 3)
        dateText = dateText.Substring(0, dateText.Length - 3);
    }
    DateTime dateTime = new DateTime();
    try
    {
      // A missing file or unparsed text reaches this call with text that does not match the
      // pattern. The exception is caught and the default DateTime is kept.
      dateTime = DateTime.ParseExact(dateText, "dd MM yyyy HH mm ss fff", (IFormatProvider) new CultureInfo("en-US"));
    }
    catch (System.Exception ex)
    {
      exception = ex;
      Debug.WriteLine("Studio::Data::Driver::File::AFileDR::ReadDateTime(): " + "Exception occurred and silently consumed. Message:");
      Debug.WriteLine("Studio::Data::Driver::File::AFileDR::ReadDateTime(): " + exception.Message);
    }
    return dateTime;
  }

  [HandleProcessCorruptedStateExceptions]
  protected override void Dispose(bool disposing)
  {
    if (disposing)
    {
      try
      {
        // The finally block makes sure the base class is disposed even when releasing the list
        // throws.
        this.ReleaseCollection();
      }
      finally
      {
        base.Dispose(true);
      }
    }
    else
      base.Dispose(false);
  }

  public enum ComTradeFormat
  {
    Format_Init = 0,
    Format_1991 = 1991, // 0x000007BF
    Format_1999 = 1999, // 0x000007CF
    Format_2001 = 1999, // 0x000007CF
    Format_Draft7 = 2000, // 0x000007D0
    // Names the Modbus driver uses
    COMTRADE_1991 = Format_1991,
    COMTRADE_DRAFT7 = Format_Draft7,
  }

  public enum Error
  {
    OK,
    ReadFailed,
    ExtractFailed,
    BuildingCollectionFailed,
    NotSupported,
    InternalError,
    RecordDescription,
    InvalidParameter,
    LibraryNotInitialized,
  }
}
