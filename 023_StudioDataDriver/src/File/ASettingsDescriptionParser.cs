/*
 * Converts between the settings tree of an AFileSetting and a text header that carries one
 * description per setting plus a list of template settings. The header is a descriptions block,
 * with "id=description" entries each closed by the 0x1E separator between begin and end markers,
 * followed by a templates block of ids separated the same way. ReadHeader parses the text held in
 * FullHeader into the descriptions dictionary and templates list, then walks the tree with
 * FeelDescriptions and consumes each matched entry. WriteHeader walks the tree with CreateHeader
 * and replaces FullHeader with fresh text. FullHeader must therefore be set before ReadHeader and
 * read after WriteHeader.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Diagnostics;
using System.IO;

namespace Studio.Data.Driver.File
{
  public class ASettingsDescriptionParser
  {
    // Constants
    public static string SETTINGEND = new string('\x1e',1);

    /// <summary>
    /// The markers start or end with the 0x1D separator character; ParseHeader searches for exactly
    /// these strings, so writers and readers must use the same values.
    /// </summary>
    public static string DESCRIPTIONSBEGIN = new string('\x1d', 1) + "Setting descriptions";

    public static string DESCRIPTIONSEND = "Setting descriptions end" + new string('\x1d', 1);

    /// <summary>
    /// Delimits the templates block, which WriteHeader places after the descriptions end marker.
    /// </summary>
    public static string TEMPLATESBEGIN = new string('\x1d', 1) + "Templates<";

    public static string TEMPLATESEND = ">Templates" + new string('\x1d', 1);

    /// <summary>
    /// Joins column and row in the CreateIdentifier overloads.
    /// </summary>
    public static string COORDSEPARATOR = ":";

    /// <summary>
    /// Separates id from description. ParseHeader splits at the first occurrence only, so a
    /// description may itself contain "=".
    /// </summary>
    public static string IDENTIFIEREND = "=";
    
    // Data members
    private AFileSetting settingFile = (AFileSetting)null;

    /// <summary>
    /// Set by the constructor and by ParseHeader; the UserHeader getter returns null while it is
    /// false.
    /// </summary>
    private bool isInitialized = false;

    private string userheader = string.Empty;

    private string settingsHeader = string.Empty;

    private string templateHeader = string.Empty;

    /// <summary>
    /// The complete header text: ReadHeader takes its input from here and WriteHeader puts its
    /// output here.
    /// </summary>
    private string allHeader = string.Empty;

    /// <summary>
    /// Template ids read from the templates block. FeelDescriptions removes each one it matches to
    /// an element.
    /// </summary>
    private List<string> templates = new List<string>();

    /// <summary>
    /// Maps id to description. ReadHeader fills it and FeelDescriptions removes matched entries, so
    /// whatever is left refers to ids absent from the tree.
    /// </summary>
    private IDictionary<string, string > descriptions = new Dictionary<string, string>();
    
    /// <summary>
    /// The key is the decimal GenericId. Removing before adding replaces an existing entry instead
    /// of throwing, but the builder receives the entry on every call, so a repeated id appears
    /// twice in the text and a later parse keeps the last one.
    /// </summary>
    private void AddDescription(int settingId, StringBuilder headerBuilder, string description)
    {
      string key = string.Format("{0}", settingId);

      this.descriptions.Remove(key);
      this.descriptions.Add(key, description);

      headerBuilder.Append(key + IDENTIFIEREND + description + SETTINGEND);
    }

    /// <summary>
    /// Adds a setting description.
    /// </summary>
    /// <param name="column">The column part of the settings id.</param>
    /// <param name="row">The row part of the setting id.</param>
    /// <param name="headerBuilder">The headerbuilder to add it to.</param>
    /// <param name="description">The description to be added.</param>
    private void AddDescription(int column, int row, StringBuilder headerBuilder, string description)
    {
      // Keys by the hex column:row identifier, for example "0a:05", rather than by a decimal id.
      string key = CreateIdentifier(column, row);

      this.descriptions.Remove(key);
      this.descriptions.Add(key, description);

      headerBuilder.Append(key + IDENTIFIEREND + description + SETTINGEND);
    }

    public int ParseHeader(string header)
    {
      string[] lines;            

      // The search covers the whole text, so anything before the begin marker is ignored.
      // LastIndexOf takes the final end marker.
      int startBegin = header.IndexOf(DESCRIPTIONSBEGIN);
      int startEnd = header.LastIndexOf(DESCRIPTIONSEND);

      // Set before any check, so even a failed parse marks the parser as initialized and replaces
      // the stored header.
      this.isInitialized = true;
      this.allHeader = header;

      if(-1 == startBegin)
      {
        Debug.WriteLine(string.Format("{0}::{1}(): {2}", 
                                     "Studio::Data::Driver::File",
                                     "ASettingsDescriptionParser::ParseHeader",
                                     string.Format("ASettingsDescriptionParser: settings description begin string not found :{0}", 
                                                    DESCRIPTIONSBEGIN)));
        return -1;
      }

      startBegin += DESCRIPTIONSBEGIN.Length;

      if(-1 == startEnd)
      {
        Debug.WriteLine(string.Format("{0}::{1}(): {2}", 
                                     "Studio::Data::Driver::File",
                                     "ASettingsDescriptionParser::ParseHeader",
                                     string.Format("ASettingsDescriptionParser: settings description end string not found :{0}", 
                                                    DESCRIPTIONSEND)));
        // Without an end marker, everything after the begin marker, including any templates block,
        // is treated as description entries.
        this.settingsHeader = header.Substring(startBegin);        
      }
      else
      {
        this.settingsHeader = header.Substring(startBegin, startEnd - startBegin);        
      }

      // RemoveEmptyEntries drops the empty piece produced by the separator written right after the
      // begin marker. For example, RS "3=Gain" RS "7=Offset" RS yields two lines.
      lines = this.settingsHeader.Split(new string[] {SETTINGEND}, StringSplitOptions.RemoveEmptyEntries);      

      Debug.WriteLine(string.Format("{0}::{1}(): {2}", 
                                   "Studio::Data::Driver::File",
                                   "ASettingsDescriptionParser::ParseHeader",                                    
                                   string.Format("ASettingsDescriptionParser: number of lines={0}", 
                                                  lines.Length)));

      // Cleared only once the begin marker has been found; the earlier failure return leaves the
      // previous entries in place.
      this.descriptions.Clear();

      for (int line = 0; line < lines.Length; ++line)
      {

      startBegin = lines[line].IndexOf(IDENTIFIEREND);

        // An index of 0 or less means either no "=" or an empty id. Such lines are logged and
        // skipped.
        if (startBegin <= 0)
        {
          Debug.WriteLine(string.Format("{0}::{1}(): {2}", 
                                       "Studio::Data::Driver::File",
                                       "ASettingsDescriptionParser::ParseHeader",
                                       string.Format("{0} '{1}' in line number {2}", 
                                                      "ASettingsDescriptionParser: expexted", 
                                                      IDENTIFIEREND, 
                                                      line)));
        }
        else
        {
          // Spaces are removed from the id only, so " 3 =x" is stored under "3" while the
          // description keeps its spacing.
          string id = lines[line].Substring(0, startBegin).Replace(" ", string.Empty);
          if (this.descriptions.ContainsKey(id))
          {
            Debug.WriteLine(string.Format("{0}::{1}(): {2}", 
                                         "Studio::Data::Driver::File",
                                         "ASettingsDescriptionParser::ParseHeader",
                                         "ASettingsDescriptionParser: (warning) identifier allready exists"));
            // A later duplicate id replaces the earlier description.
            this.descriptions.Remove(id);
          }

          // Takes the text after the first "=": "7=a=b" gives id "7" and description "a=b".
          this.descriptions.Add(id, lines[line].Substring(IDENTIFIEREND.Length + startBegin));
        }
      }      

      // Parse the setting header
      this.templates.Clear();
      startBegin = header.IndexOf(TEMPLATESBEGIN);
      startEnd = header.LastIndexOf(TEMPLATESEND);

      // Both template markers are required; otherwise the list stays empty and templateHeader
      // keeps its earlier value.
      if ((-1 != startBegin) && (-1 != startEnd))
      {
        startBegin += TEMPLATESBEGIN.Length;
        string templateString = header.Substring(startBegin, startEnd - startBegin);        
        this.templateHeader = templateString;
        lines = templateString.Split(new string[] { SETTINGEND }, StringSplitOptions.RemoveEmptyEntries);

        for (int line = 0; line < lines.Length; ++line)
        {
          this.templates.Add(lines[line]);
        }

        // Once the begin marker exists, the result is 0 whether or not a templates block was
        // found.
        return 0;
      }
      // Not an error (message if neccessary)
      return 0;
    }

    /// <summary>
    /// Walks the tree depth first and copies each parsed description onto the group or element
    /// whose GenericId matches. It also marks elements listed as templates.
    /// </summary>
    public int FeelDescriptions(ISettingsCollection settings,ref int settingId)
    {
      string identifier = null;
      string description = null;

      ASettingsGroup pGroup;
      ASettingElement pEntry;

      ISettingElement pChildSetting;

      if (0 < settings.Count)
      {
        for (int i = 0; i < settings.Count; ++i)
        {        
          // Counts every child visited, nested ones included. Lookups use GenericId, not this
          // counter.
          ++settingId;
          pChildSetting = settings.GetChild(i);

          if (true == pChildSetting.IsGroup)
          {
            pGroup = pChildSetting as ASettingsGroup;

            // A child that reports IsGroup but is not an ASettingsGroup is logged, and its
            // children are not visited.
            if (null == pGroup)
            {
              Debug.WriteLine(string.Format("{0}::{1}(): {2}", 
                                           "Studio::Data::Driver::File",
                                           "ASettingsDescriptionParser::FeelDescriptions",
                                           "ASettingsDescriptionParser: a group is not a ASettingsGroup"));
            }
            else
            {              
              int gid = pGroup.GenericId;
              identifier = string.Format("{0}", gid);
              
              if(true == this.descriptions.TryGetValue(identifier,out description))
              {
                // The matched entry is removed, so ReadHeader's leftover check reports only
                // descriptions that matched nothing.
                this.descriptions.Remove(identifier);
                pGroup.Description = description;
              }

              // Recurses into the group, which is accepted as an ISettingsCollection; settingId
              // keeps counting across levels.
              this.FeelDescriptions(pGroup, ref settingId);
            }
          }
          else
          {
            pEntry = pChildSetting as ASettingElement;

            if (null == pEntry)
            {
              Debug.WriteLine(string.Format("{0}::{1}(): {2}", 
                                           "Studio::Data::Driver::File",
                                           "ASettingsDescriptionParser::FeelDescriptions",
                                           "ASettingsDescriptionParser: an element is not a ISetting"));
            }
            else
            {              
              int eid = pEntry.GenericId;
              identifier = string.Format("{0}", eid);
              
              if(true == this.descriptions.TryGetValue(identifier,out description))
              {
                this.descriptions.Remove(identifier);
                pEntry.Description = description;
              }

              // Check if it is a template
              for (int j = 0; j < this.templates.Count; ++j)
              {
                // Every matching template entry is removed, and decrementing j after RemoveAt
                // keeps the shifted next entry from being skipped.
                if(true == (this.templates[j] == identifier))
                {
                  pEntry.IsTemplate = true;
                  this.templates.RemoveAt(j);
                  --j;
                }      
              }
            }   
          }
        }        
      }

      // Returns 0 in all cases.
      return 0;
    }

    /// <summary>
    /// Mirror of FeelDescriptions: walks the tree depth first, appending one entry per non-empty
    /// description to headerBuilder and each template element's id to templateBuilder.
    /// </summary>
    public int CreateHeader(ISettingsCollection settings, StringBuilder headerBuilder, StringBuilder templateBuilder, ref int settingId)
    {
      // A null or empty collection appends nothing and still returns 0.
      if(null != settings)
      {
        ISettingElement pChildSetting;
        ASettingsGroup pGroup;
        ASettingElement pEntry;

        if (0 < settings.Count)
        {          
          for (int i = 0; i < settings.Count; ++i)
          {            
            ++settingId;
            pChildSetting = settings.GetChild(i);

            if (true == pChildSetting.IsGroup)
            {
              pGroup = pChildSetting as ASettingsGroup;

              if (null == pGroup)
              {
                Debug.WriteLine(string.Format("{0}::{1}(): {2}", 
                                             "Studio::Data::Driver::File",
                                             "ASettingsDescriptionParser::CreateHeader",
                                             "ASettingsDescriptionParser: a group is not a ASettingsGroup"));
              }
              else
              {
                // Only non-empty descriptions are written, so settings without one are absent from
                // the header and are left untouched when it is read back.
                if(false == string.IsNullOrEmpty(pGroup.Description))
                {
                  this.AddDescription(pGroup.GenericId, headerBuilder, pGroup.Description);
                }
                
                this.CreateHeader(pGroup,headerBuilder,templateBuilder,ref settingId);
              }

            }
            else
            {
              pEntry = pChildSetting as ASettingElement;

              if (null == pEntry)
              {
                Debug.WriteLine(string.Format("{0}::{1}(): {2}", 
                                             "Studio::Data::Driver::File",
                                             "ASettingsDescriptionParser::CreateHeader",
                                             "ASettingsDescriptionParser: an element is not a ISetting"));
              }
              else
              {
                if(false == string.IsNullOrEmpty(pChildSetting.Description))
                {
                  // Keyed by GenericId, the same value FeelDescriptions looks up on reading.
                  this.AddDescription(pEntry.GenericId, headerBuilder, pChildSetting.Description);    
                }

                // Check if it is a template
                if(true == pChildSetting.IsTemplate)
                {
                  // The separator goes only between ids: templates 4 and 9 give "4" RS "9", with
                  // none leading or trailing.
                  if(templateBuilder.Length > 0)
                  {
                    templateBuilder.Append(SETTINGEND);
                  }
                  templateBuilder.Append(pEntry.GenericId);      
                }
              }            
            }
          }          
        }
      }
      return 0;
    }

    /// <summary>Creates a identifier for a given id.</summary>
    /// <param name="settingId">The setting id.</param>
    /// <returns>The identifier.</returns>
    public static string CreateIdentifier(int settingId)
    {
      return string.Format("{0}",settingId);
    }

    /// <summary>Creates a identifier by a given column and row.</summary>
    /// <param name="column">The column.</param>
    /// <param name="row">The row.</param>
    /// <returns>The identifier string.</returns>
    public static string CreateIdentifier(int column,int row)
    {
      // Adding 256 and keeping two hex digits gives a fixed width: column 10 becomes 266,
      // formatted "10a", giving "0a". Values outside 0 to 255 wrap; for example, 256 gives "00".
      string colStr = string.Format("{0,3:x}", column + 256).Substring(1, 2);
      string rowStr = string.Format("{0,3:x}", row + 256).Substring(1, 2);            

      return colStr + COORDSEPARATOR + rowStr;
    }
    /// <summary>Creates a identifier by a given column and row.</summary>
    /// <param name="column">The column.</param>
    /// <param name="row">The row.</param>
    /// <returns>The identifier string.</returns>
    public static string CreateIdentifier(string column, string row)
    {
      // Joins the strings as given, without any formatting.
      return column + COORDSEPARATOR + row;
    }

    public ASettingsDescriptionParser(AFileSetting settingFile)
    {
      // Starts as true, so UserHeader returns the stored value even before any parse.
      this.isInitialized = true;
      this.descriptions = new Dictionary<string, string>();
      this.templates = new List<string>();
      this.settingsHeader = string.Empty;
      this.templateHeader = string.Empty;
      this.settingFile = settingFile;

      this.userheader = string.Empty;
      this.allHeader = string.Empty;
    }

    public int ReadHeader()
    {
      // Return codes: -1 no file, -2 file not opened, -3 parse failed, -4 FeelDescriptions failed,
      // 0 success.
      if (this.settingFile == null)
      {
        Debug.WriteLine(string.Format("{0}::{1}(): {2}", 
                                     "Studio::Data::Driver::File",
                                     "ASettingsDescriptionParser::ReadHeader",
                                     "ASettingsDescriptionParser: not initialized properly"));
        return -1;
      }

      if (this.settingFile.IsOpened() == false)
      {
        Debug.WriteLine(string.Format("{0}::{1}(): {2}", 
                                     "Studio::Data::Driver::File",
                                     "ASettingsDescriptionParser::ReadHeader",
                                     "ASettingsDescriptionParser: setting file is not opened"));
        return -2;
      }

      // Read the header info
      this.descriptions.Clear();
      this.templates.Clear();

      int result;      

      // Parses whatever was placed in FullHeader; this method reads no file itself.
      string strHeader = this.allHeader;

      result = this.ParseHeader(strHeader);

      if (0 != result)
      {
        return -3;
      }

      int settingId = 0;

      result = this.FeelDescriptions(this.settingFile.SettingsCollection,ref settingId);

      if (0 != result)
      {
        return -4;
      }

      // Entries still present matched no setting. Each is reported as a warning through the event
      // logger, and the method still returns 0.
      if (this.descriptions.Count > 0)
      {
        string buffer = null;

        foreach(string desc in this.descriptions.Keys)
        {
          // This setting is not in the settings file
          if(false != this.descriptions.TryGetValue(desc,out buffer))
          {
            Studio.Logger.EventLogger.Instance.WriteWarning(desc + IDENTIFIEREND + buffer + " an invalid setting description");  
          }
        }
      }

      return 0;
    }

    public int WriteHeader()
    {
      string allHeader;
      AFileSetting pFile = this.settingFile;

      StringBuilder headerBuilder = new StringBuilder();
      StringBuilder templateBuilder = new StringBuilder();

      // Both the file and its SettingsCollection are needed. Otherwise nothing is built,
      // FullHeader is unchanged and -1 is returned.
      if ((null != pFile) && (null != pFile.SettingsCollection))
      {
        int id = 0;
        this.CreateHeader(this.settingFile.SettingsCollection, headerBuilder,templateBuilder, ref id);

        // For one description and one template this gives GS"Setting
        // descriptions"RS"3=Gain"RS"Setting descriptions end"GS followed by the templates block.
        allHeader = DESCRIPTIONSBEGIN + SETTINGEND + headerBuilder + DESCRIPTIONSEND;
        // The templates block is always appended, even when empty.
        allHeader += TEMPLATESBEGIN + templateBuilder.ToString() + TEMPLATESEND;
        this.allHeader = allHeader;
        
        return 0;
      }
      else
      {
        Debug.WriteLine(string.Format("{0}::{1}(): {2}", 
                                     "Studio::Data::Driver::File",
                                     "ASettingsDescriptionParser::WriteHeader", 
                                     "settingFile or settingFile->SettingsCollection is nullptr.")); 

        Debug.WriteLine(string.Format("{0}::{1}(): {2}", 
                                     "Studio::Data::Driver::File",
                                     "ASettingsDescriptionParser::WriteHeader", 
                                     "Writing header failed.")); 
        return -1;
      }
    }

    // Returns the parsing state of the header.
    public bool IsParsed
    {
      get
      {
        // Reports isInitialized, which the constructor already sets to true.
        return this.isInitialized;
      }
    }

    /// <summary>Gets or sets the full header.</summary>
    /// <value>The full header.</value>
    public string FullHeader
    {
      set
      { 
        this.allHeader = value;
      }
      get
      {
        return this.allHeader;
      }
    }

    // User comment
    public string UserHeader
    {
      set
      {
        this.userheader = value;
      }
      get
      {
        // Returns null, after a debug message, while isInitialized is false.
        if(this.isInitialized == true)
        {
          return this.userheader;
        }
        else
        {
          Debug.Print("ASettingsDescriptionParser: not parsed");
          return null;
        }
      }
    }

    /// <summary>Forces to write a file containing the settings identifiers (8bit format).</summary>
    /// <param name="dscpFile">The dscp file.</param>
    /// <returns>True if the function succeeds.</returns>
    public static bool ForceWriteDscpFile(string dscpFile, List<string> list)
    { 
        // Treats the list as alternating id and description items and writes them as a
        // descriptions block only.
        int i;
        System.Text.StringBuilder builder = new System.Text.StringBuilder();

        i = 0;
        if (0 < list.Count)
        {
          // With an odd count the last item is ignored: [3, Gain, 7] writes only "3=Gain". An
          // empty list writes an empty block.
          while (i + 1 != list.Count)
          {
            builder.Append(list[i]);
            builder.Append(IDENTIFIEREND);
            builder.Append(list[i + 1]);
            builder.Append(SETTINGEND);

            i += 2;
            // Needed for an even count: once i reaches Count, i + 1 differs from Count and the
            // loop would otherwise read past the end.
            if (i >= list.Count)
            {
              break;
            }
          }
        }
        
        // No templates block is written here.
        string strOut = DESCRIPTIONSBEGIN + SETTINGEND + builder + DESCRIPTIONSEND;
        // FileMode.Create truncates an existing file. Exceptions from opening the file are not
        // caught and reach the caller.
        FileStream fs = new FileStream(dscpFile, FileMode.Create);
        BinaryWriter bw = new BinaryWriter(fs);

        try
        {
          // BinaryWriter.Write(string) writes a length prefix before the encoded text. ParseHeader
          // skips whatever precedes the begin marker.
          bw.Write(strOut);
        }
        catch (Exception)
        {
          // Any exception during the write gives false; the finally block still closes the stream.
          return false;
        }
        finally
        {
          fs.Close();
        }

        return true;
    }
  }
}
