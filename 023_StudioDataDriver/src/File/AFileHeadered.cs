/*
 * Gives a setting file a companion description file at the same path with the .dscp extension,
 * which holds per-setting descriptions and template marks. SettingsDescriptionsParse reads that
 * file into m_strSettingsDescriptions, hands the text to the ASettingsDescriptionParser through
 * its FullHeader property, and lets the parser attach the descriptions to the settings.
 * SettingsDescriptionsBuild works the other way: the parser builds the text from the settings, and
 * the text is copied back and saved. The parser is created in the constructor with a reference to
 * this object. ForceWrite clears the attributes of both files while the inherited Write runs, then
 * restores them.
 */
using System;
using System.Diagnostics;
using System.IO;

namespace Studio.Data.Driver.File
{
  /// <summary>
  /// Reads and writes a parameter file including description header.
  /// </summary>
  public abstract class AFileHeadered : AFileSetting
  {
    /// <summary>
    /// Put onto the setting file path to name its description file, so cfg\amp.set becomes
    /// cfg\amp.dscp. ForceWrite, DescriptionsLoad, DescriptionsSave and GetDescriptionFilePath all
    /// build that name the same way.
    /// </summary>
    private static string m_strHeaderedFileExtention = ".dscp";

    #region Property implementations ################################################################################    
    /// <summary>
    /// Gets or sets the user header description.
    /// </summary>
    /// <value>
    /// The user header description.
    /// </value>
    public override string UserHeaderDescription
    { 
      get { return this.m_strUserHeader; }
      set 
      {
        // A null value is logged and dropped, so the previous text stays. This setter never stores
        // null.
        if (value == null)
        {
          Debug.WriteLine("Studio::Data::Driver::File::AFileHeadered::UserHeaderDescription::set(): " +
                          "atemp to set user header to nullptr");
        }
        else
        {
          this.m_strUserHeader = value;
        } 
      }
    }
    #endregion

    /// <summary>
    /// Forces the write.
    /// </summary>
    /// <returns></returns>
    public override int ForceWrite()
    {
      string file, file_descr;
      // Stays Normal when the setting file does not exist yet, and that value is then applied to
      // both files after Write.
      FileAttributes fileAttr = FileAttributes.Normal;

      Trace.WriteLine("ForceWrite::AFileHeadered->FilePath: '" + this.FilePath + "'");
      if (this.FilePath != null)
      {
        int length = this.FilePath.Length;

        Trace.WriteLine("ForceWrite::AFileHeadered->FilePath Length:" + length.ToString());
      }
      Trace.WriteLine("ForceWrite::AFileHeadered->FileName: '" + this.FileName + "'");
      if (this.FileName != null)
      {
        int length = this.FileName.Length;

        Trace.WriteLine("ForceWrite::AFileHeadered->FileName Length:" + length.ToString());
      }
      // Path.Combine throws ArgumentNullException if FilePath or FileName is null; the traces
      // above are written before that can happen.
      file = System.IO.Path.Combine(this.FilePath, this.FileName);
      if (System.IO.File.Exists(file))
      {
        fileAttr = System.IO.File.GetAttributes(file);
        // Attributes such as ReadOnly are cleared so the inherited Write can overwrite the file;
        // the old value is kept in fileAttr for the restore below.
        System.IO.File.SetAttributes(file, FileAttributes.Normal);
      }
      file_descr = System.IO.Path.ChangeExtension(file, m_strHeaderedFileExtention);
      if (System.IO.File.Exists(file_descr))
      {
        // The description file's own attributes are not saved before they are cleared.
        System.IO.File.SetAttributes(file_descr, FileAttributes.Normal);
      }

      // Write is inherited; its return code reaches the caller unchanged once the attributes are
      // restored.
      int retVal = this.Write();

      // Restore the file attribute
      if (System.IO.File.Exists(file))
      {
        System.IO.File.SetAttributes(file, fileAttr);
      }
      if (System.IO.File.Exists(file_descr))
      {
        // The description file receives the setting file's saved attributes, not its own earlier
        // ones, including when Write has just created it.
        System.IO.File.SetAttributes(file_descr, fileAttr);
      }
      return retVal;
    }

    /// <summary>
    /// Computes the description file name from any setting path without needing an instance, using
    /// the same extension swap as the instance methods.
    /// </summary>
    public static string GetDescriptionFilePath(string settingPath)
    {
      return System.IO.Path.ChangeExtension(settingPath, m_strHeaderedFileExtention);
    }

    /// <summary>
    /// Gets the settings descriptions.
    /// </summary>
    /// <returns>The settings descriptions.</returns>
    public string GetDescriptions()
    {
      // The raw text last read by SettingsDescriptionsParse or built by SettingsDescriptionsBuild.
      // It is empty after construction and after a load that found no file.
      return this.m_strSettingsDescriptions;
    }

    #region Class implementation ####################################################################################
    /// <summary>
    /// Initializes a new instance and the inherited types of the <see cref="AFileHeadered"/> class.
    /// </summary>
    protected AFileHeadered()
    {
      // The flag becomes true only when every step succeeds. If creating the parser throws, the
      // finally block disposes the base resources before the exception propagates.
      bool flag = false;
      try
      {
        this.m_strUserHeader = string.Empty;
        this.m_strSettingsDescriptions = string.Empty;
        // The parser keeps this object and later reads its SettingsCollection and its IsOpened
        // state.
        m_pHeaderParser = new ASettingsDescriptionParser(this);
        flag = true;
      }
      finally
      {
        if (!flag)
        {
          base.Dispose(true);
        }
      }
    }

    /// <summary>
    /// Parses the settings description header.
    /// </summary>
    /// <returns></returns>
    public int SettingsDescriptionsParse()
    {
      int result;
      DateTime time = DateTime.Now;

      System.Diagnostics.Debug.Write(time.ToLongTimeString());
      System.Diagnostics.Debug.WriteLine(" Studio::Data::Driver::File::AFileHeadered::SettingsDescriptionsParse()...");
      System.Diagnostics.Debug.Indent();

      // DescriptionsLoad returns nonzero both when the file is missing and on an IO error, so a
      // setting file without a description file makes this method return -1.
      if (DescriptionsLoad() != 0)
      {
        // Each return path unindents and flushes, which keeps the Debug indentation balanced with
        // the Indent call above.
        System.Diagnostics.Debug.Unindent();
        DateTime time2 = DateTime.Now;

        System.Diagnostics.Debug.Write(time2.ToLongTimeString());
        System.Diagnostics.Debug.WriteLine(" " + "Studio::Data::Driver::File::AFileHeadered::SettingsDescriptionsParse" + "() end.");
        System.Diagnostics.Debug.Flush();
        return -1;
      }

      // The parser only reads FullHeader, so the text must be handed over before ReadHeader runs.
      // ReadHeader's codes -1 to -4 all become -1 here.
      this.m_pHeaderParser.FullHeader = this.m_strSettingsDescriptions;
      result = this.m_pHeaderParser.ReadHeader();

      if (result != 0)
      {
        System.Diagnostics.Debug.WriteLine("Studio::Data::Driver::File::AFileHeadered::SettingsDescriptionsParse(): " +
                                            "ReadHeader(): return code" + result);
        System.Diagnostics.Debug.Unindent();
        DateTime time3 = DateTime.Now;

        System.Diagnostics.Debug.Write(time3.ToLongTimeString());
        System.Diagnostics.Debug.WriteLine(" " + "Studio::Data::Driver::File::AFileHeadered::SettingsDescriptionsParse" + "() end.");
        System.Diagnostics.Debug.Flush();
        return -1;
      }

      System.Diagnostics.Debug.Unindent();
      DateTime time4 = DateTime.Now;

      System.Diagnostics.Debug.Write(time4.ToLongTimeString());
      System.Diagnostics.Debug.WriteLine(" " + "Studio::Data::Driver::File::AFileHeadered::SettingsDescriptionsParse" + "() end.");
      System.Diagnostics.Debug.Flush();
      return 0;
    }

    /// <summary>
    /// Writes the header of the current setting file.
    /// </summary>
    /// <returns></returns>
    public int SettingsDescriptionsBuild()
    {
      // WriteHeader fails only when the file or its SettingsCollection is null; the stored text is
      // then left as it was.
      int result = this.m_pHeaderParser.WriteHeader();

      if (result != 0)
      {
        System.Diagnostics.Debug.WriteLine("Studio::Data::Driver::File::AFileHeadered::SettingsDescriptionsBuild(): " +
                                            "WriteHeader() return code " + result);
        return -1;
      }

      // The built text is copied before it is saved. The result of DescriptionsSave does not
      // change the return value, which is 0 whenever the build succeeded.
      this.m_strSettingsDescriptions = this.m_pHeaderParser.FullHeader;
      this.DescriptionsSave();
      return 0;
    }    

    /// <summary>
    /// Loads the file header descriptions, has to be overridden in the inherited classes.
    /// </summary>
    /// <returns></returns>
    protected abstract int FileHeaderDescriptionLoad();
   
    /// <summary>
    /// Stores the file header descriptions, has to overridden in the inherited classes.
    /// </summary>
    /// <returns></returns>
    protected abstract int FileHeaderDescriptionStore();

    /// <summary>
    /// Loads the header file.
    /// </summary>
    /// <returns></returns>
    private int DescriptionsLoad()
    {
      string file;
      System.IO.FileStream fileStream = null;
      System.IO.StreamReader streamReader = null;
      int result;
      System.IO.IOException ex = null;

      result = -1;
      // Reset first, so a missing or unreadable file leaves empty text rather than the previous
      // contents.
      this.m_strSettingsDescriptions = string.Empty;
      fileStream = null;
      streamReader = null;

      file = System.IO.Path.Combine(this.FilePath, this.FileName);
      file = System.IO.Path.ChangeExtension(file, m_strHeaderedFileExtention);

      try
      {
        // A missing file throws nothing; result simply stays -1.
        if (System.IO.File.Exists(file))
        {
          fileStream = System.IO.File.OpenRead(file);
          streamReader = new System.IO.StreamReader(fileStream);
          this.m_strSettingsDescriptions = streamReader.ReadToEnd();
          result = 0;
        }
      }
      catch (System.IO.IOException iOException)
      {
        // Only IOException is caught. Others, such as UnauthorizedAccessException, reach the
        // caller after the finally block has closed the stream.
        ex = iOException;
        System.Diagnostics.Debug.WriteLine("Studio::Data::Driver::File::AFileHeadered::DescriptionsLoad(): " +
                                            "error reading description file '" + file + "'.");
        System.Diagnostics.Debug.WriteLine("Studio::Data::Driver::File::AFileHeadered::DescriptionsLoad(): " +
                                            ex.Message);
      }
      finally
      {
        if (fileStream != null)
        {
          // Closing the FileStream releases the handle. The reader is not closed separately
          // because it has already read to the end.
          fileStream.Close();
        }
      }

      return result;
    }

    /// <summary>
    /// Saves the file header.
    /// </summary>
    /// <returns></returns>
    private int DescriptionsSave()
    {
      string file;
      System.IO.FileStream fileStream;
      System.IO.StreamWriter streamWriter = null;
      int result;
      System.IO.IOException ex = null;

      result = -1;
      fileStream = null;
      file = System.IO.Path.Combine(this.FilePath, this.FileName);
      file = System.IO.Path.ChangeExtension(file, m_strHeaderedFileExtention);

      try
      {
        // FileMode.Create creates the file or truncates it, so the file holds only the new text.
        fileStream = System.IO.File.Open(file, System.IO.FileMode.Create);
        streamWriter = new System.IO.StreamWriter(fileStream);
        streamWriter.Write(this.m_strSettingsDescriptions);
        // The flush is required because StreamWriter buffers and only the FileStream is closed in
        // finally; without it, buffered text would not reach the file.
        streamWriter.Flush();
        result = 0;
      }
      catch (System.IO.IOException iOException)
      {
        ex = iOException;
        System.Diagnostics.Debug.WriteLine("Studio::Data::Driver::File::AFileHeadered::DescriptionsSave(): " +
                                            ex.Message);
        System.Diagnostics.Debug.WriteLine("Studio::Data::Driver::File::AFileHeadered::DescriptionsSave(): " +
                                            "Error saving description file " + file);
      }
      finally
      {
        if (fileStream != null)
        {
          fileStream.Close();
        }
      }

      return result;
    }
    #endregion  
    // Data members
    protected string m_strSettingsDescriptions = null;

    /// <summary>
    /// Kept non-null by the UserHeaderDescription setter. The description file methods here do not
    /// write it.
    /// </summary>
    protected string m_strUserHeader = null;

    /// <summary>
    /// Created in the constructor and reused for every parse and build of this file.
    /// </summary>
    private ASettingsDescriptionParser m_pHeaderParser = null;
  }
}
