/*
 * Holds fixed lookup tables and plain data types for the data model: two read-only record tables,
 * a three-line file header, small structs and code enumerations. The operation table pairs each
 * STR_ name with four bytes, an action name and a category string, and every action name it uses
 * also has a record in the action table. The action table numbers its 50 records 1 to 50 in their
 * second byte and gives each a class string such as CSARead or CSAWrite. TFileHeader keeps three
 * strings at fixed indices and repairs the version field of the device line when that line is
 * read.
 */
using System;
using System.IO;
using System.Linq;
using System.Collections.Generic;

namespace CsDMod
{
  public partial class dataModel : dataModelInterface
  {
	  // CSO-types
    public class CCSOperObject
    {
      /// <summary>
      /// The list is wrapped in a ReadOnlyCollection, so Add, Remove or an indexer set through this
      /// IList throws NotSupportedException, and readonly stops the field from being reassigned.
      /// Being an instance field, each CCSOperObject builds its own 52 records. Several records
      /// share an action name: the three STR_DeviceClose records all name HMICloseKey with
      /// different first and third bytes. The third bytes of STR_ChangePassw1 to 4 (36 to 39) equal
      /// the second bytes of the action records ChangePassw1 to 4.
      /// </summary>
      public readonly IList<CRecCSOperObject> m_CSOperObjectsTabPreDef = new System.Collections.ObjectModel.ReadOnlyCollection<CRecCSOperObject>(
                        new[] 
                              {
                                new CRecCSOperObject( "STR_InitCU", 
                                        (byte)16,(byte)64,(byte)0,  (byte)0,    "IdentRequestCU" ,"SYST.Default" ),
                                new CRecCSOperObject( "STR_InitFCB", 
                                        (byte)16,(byte)71,(byte)0,  (byte)0,    "IdentRequestFCB","SYST.Default" ),
                                new CRecCSOperObject( "STR_CmdReadDistData", 
                                        (byte)24,(byte)0,(byte)0,   (byte)0,    "ReadoutFault"   ,"SYST.Command" ),
                                new CRecCSOperObject( "STR_AckDistData", 
                                        (byte)25,(byte)0,(byte)0,   (byte)0,    "ReadoutFaultAck","SYST.Command" ),
                                new CRecCSOperObject( "STR_TimeSynch", 
                                        (byte)6,(byte)0,(byte)0,    (byte)0,    "TimeSynch"       ,"SYST.Command" ),
                                new CRecCSOperObject( "STR_GeneralInterrgtn", 
                                        (byte)7,(byte)0,(byte)0,    (byte)0,    "GeneralInterrogtn","SYST.Command" ),
                                new CRecCSOperObject( "STR_Measurements1", 
                                        (byte)3,(byte)0,(byte)0,    (byte)0,    "Measurements1","PROT.Metering"  ),
                                new CRecCSOperObject( "STR_Measurements2", 
                                        (byte)9,(byte)0,(byte)0,    (byte)0,    "Measurements2","PROT.Metering"  ),
                                new CRecCSOperObject( "STR_ActivateSubset1", 
                                        (byte)32,(byte)0,(byte)0,   (byte)23,   "ActivateSubset1" ,"SYST.Command" ),
                                new CRecCSOperObject( "STR_ActivateSubset2", 
                                        (byte)32,(byte)0,(byte)0,   (byte)24,   "ActivateSubset2","SYST.Command" ),
                                new CRecCSOperObject( "STR_ActivateSubset3", 
                                        (byte)32,(byte)0,(byte)0,   (byte)25,   "ActivateSubset3","SYST.Command" ),
                                new CRecCSOperObject( "STR_ActivateSubset4", 
                                        (byte)32,(byte)0,(byte)0,   (byte)26,   "ActivateSubset4","SYST.Command" ),
                                new CRecCSOperObject( "STR_ReadDump", 
                                        (byte)187,(byte)0,(byte)0,  (byte)0,    "ReadDump"        ,"SYST.ListTransfer"    ),
                                new CRecCSOperObject( "STR_ChangePassw1", 
                                        (byte)203,(byte)0,(byte)36, (byte)180,  "ChangePassw1"    ,"SYST.Config" ),
                                new CRecCSOperObject( "STR_ChangePassw2", 
                                        (byte)203,(byte)0,(byte)37, (byte)180,  "ChangePassw2","SYST.Config" ),
                                new CRecCSOperObject( "STR_ChangePassw3", 
                                        (byte)203,(byte)0,(byte)38, (byte)180,  "ChangePassw3","SYST.Config" ),
                                new CRecCSOperObject( "STR_ChangePassw4", 
                                        (byte)203,(byte)0,(byte)39, (byte)180,  "ChangePassw4","SYST.Config" ),
                                new CRecCSOperObject("STR_ToggleMPAText",
                                        (byte)0,(byte)0,(byte)0,  (byte)0,    "HMIToggleMPAText"        ,"SYST.HMI" ),
                                new CRecCSOperObject("STR_DeviceClose_0x14",
                                        (byte)20,(byte)0,(byte)242,  (byte)0,    "HMICloseKey"        ,"CTRL.Command" ),
                                new CRecCSOperObject("STR_DeviceClose_0x2D",
                                        (byte)45,(byte)0,(byte)249,  (byte)0,    "HMICloseKey"        ,"CTRL.Command" ),
                                new CRecCSOperObject("STR_DeviceClose_0x2e",
                                        (byte)46,(byte)0,(byte)242,  (byte)0,    "HMICloseKey"        ,"CTRL.Command" ),
                                new CRecCSOperObject("STR_DeviceOpen_0x14",
                                        (byte)20,(byte)0,(byte)242,  (byte)0,    "HMIOpenKey"        ,"CTRL.Command" ),
                                new CRecCSOperObject("STR_DeviceOpen_0x2D",
                                        (byte)45,(byte)0,(byte)249,  (byte)0,    "HMIOpenKey"        ,"CTRL.Command" ),
                                new CRecCSOperObject("STR_DeviceOpen_0x2E",
                                        (byte)46,(byte)0,(byte)242,  (byte)0,    "HMIOpenKey"        ,"CTRL.Command" ),
                                new CRecCSOperObject("STR_SelectDEV",
                                        (byte)0,(byte)0,(byte)0,  (byte)0,    "HMISelectBayKey"        ,"CTRL.Command" ),
                                new CRecCSOperObject("STR_SetLocRemote",
                                        (byte)0,(byte)0,(byte)0,  (byte)0,    "HMILclRmtKey"        ,"CTRL.Command" ),
                                new CRecCSOperObject("STR_SetLoaderModeHMI",
                                        (byte)0,(byte)0,(byte)0,  (byte)0,    "HMIClearReadKey"        ,"SYST.Command" ),
                                new CRecCSOperObject("STR_SelectSignal",
                                        (byte)0,(byte)0,(byte)0,  (byte)0,    "HMISelectSignalKey"        , "CTRL.Command" ),
                                new CRecCSOperObject("STR_ClearSignal",
                                        (byte)0,(byte)0,(byte)0,  (byte)0,    "HMIClearSignalKey"        ,"CTRL.Command" ),
                                new CRecCSOperObject( "STR_TlgrReadParam", 
                                        (byte)140,(byte)0,(byte)0, (byte)0,    "TlgrReadParam"        ,"SYST.Config" ),

                                new CRecCSOperObject( "STR_TlgrWrtBinParam", 
                                        (byte)232,(byte)0,(byte)0, (byte)0,      "TlgrWriteBinParam"        ,"SYST.Config" ),

                                new CRecCSOperObject( "STR_TlgrWrtAnaParam", 
                                        (byte)144,(byte)0,(byte)0, (byte)0,      "TlgrWriteAnaParam"        ,"SYST.Config" ),

                                new CRecCSOperObject( "STR_TlgrGeneralCmd", 
                                        (byte)20,(byte)0,(byte)0,  (byte)0,    "TlgrGenCmd"        ,"SYST.Config" ),

                                new CRecCSOperObject( "STR_TlgrFileTransmsn", 
                                        (byte)204,(byte)0,(byte)0, (byte)0,    "TlgrFile"        ,"SYST.Config" ),

                                new CRecCSOperObject( "STR_TlgrWrtTextParam", 
                                        (byte)203,(byte)0,(byte)0, (byte)0,    "TlgrWriteTextParam"        ,"SYST.Config" ),
								
                                new CRecCSOperObject( "STR_ReadKey", 
                                        (byte)0,(byte)0,(byte)0, (byte)0,    "HMIReadKey"  , "SYST.HMI" ),

                                new CRecCSOperObject( "STR_ClearKey", 
                                        (byte)0,(byte)0,(byte)0, (byte)0,    "HMIClearKey"  , "SYST.HMI" ),

                                new CRecCSOperObject( "STR_PageKey", 
                                        (byte)0,(byte)0,(byte)0, (byte)0,    "HMIPageKey"  , "SYST.HMI" ),

                                new CRecCSOperObject( "STR_UpKey", 
                                        (byte)0,(byte)0,(byte)0, (byte)0,    "HMIUpKey"  , "SYST.HMI" ),

                                new CRecCSOperObject( "STR_DownKey", 
                                        (byte)0,(byte)0,(byte)0, (byte)0,    "HMIDownKey"  , "SYST.HMI" ),

                                new CRecCSOperObject( "STR_LeftKey", 
                                        (byte)0,(byte)0,(byte)0, (byte)0,    "HMILeftKey"  , "SYST.HMI" ),

                                new CRecCSOperObject( "STR_RightKey", 
                                        (byte)0,(byte)0,(byte)0, (byte)0,    "HMIRightKey"  , "SYST.HMI" ),

                                new CRecCSOperObject( "STR_EnterKey", 
                                        (byte)0,(byte)0,(byte)0, (byte)0,    "HMIEnterKey"  , "SYST.HMI" ),

                                new CRecCSOperObject( "STR_UploadFile", 
                                        (byte)0,(byte)0,(byte)0, (byte)0,    "UploadFile"  , "SYST.Config" ),

                                new CRecCSOperObject( "STR_DownloadFile", 
                                        (byte)0,(byte)0,(byte)0, (byte)0,    "DownloadFile"  , "SYST.Config" ),

                                new CRecCSOperObject( "STR_DeleteFile", 
                                        (byte)0,(byte)0,(byte)0, (byte)0,    "DeleteFile"  , "SYST.Config" ),

                                new CRecCSOperObject( "STR_HMIFctnKey1", 
                                        (byte)0,(byte)0,(byte)0, (byte)0,    "HMIFunctionKey1"  , "SYST.HMICmd" ),

                                new CRecCSOperObject( "STR_HMIFctnKey2", 
                                        (byte)0,(byte)0,(byte)0, (byte)0,    "HMIFunctionKey2"  , "SYST.HMICmd" ),

                                new CRecCSOperObject( "STR_HMIFctnKey3", 
                                        (byte)0,(byte)0,(byte)0, (byte)0,    "HMIFunctionKey3"  , "SYST.HMICmd" ),

                                new CRecCSOperObject( "STR_HMIFctnKey4", 
                                        (byte)0,(byte)0,(byte)0, (byte)0,    "HMIFunctionKey4"  , "SYST.HMICmd" ),

                                new CRecCSOperObject( "STR_HMIFctnKey5", 
                                        (byte)0,(byte)0,(byte)0, (byte)0,    "HMIFunctionKey5"  , "SYST.HMICmd" ),
                                
                                new CRecCSOperObject( "STR_HMIFctnKey6", 
                                        (byte)0,(byte)0,(byte)0, (byte)0,    "HMIFunctionKey6"  , "SYST.HMICmd" )
                                
                                }
                                );

      /// <summary>
      ///  Construtor for CCSOperObject - Call of base class constructor
      /// </summary>
      public CCSOperObject()
      {
      }
      /// <summary>
      ///  Gets the number Of Pre defined CSOperObjects
      /// </summary>
      /// <returns>The number of pre defined CSOperObjects</returns>
      /// <example>
      /// <code>
      /// int preDefinedCSOperObjects = dData.getNumberOfPreDefCSOperObjects();
      /// </code>
      /// </example>
      public int getNumberOfPreDefCSOperObjects()
      {
        // The table is fixed at construction, so this returns 52 for every instance.
        return (m_CSOperObjectsTabPreDef.Count);
      }

    };

    /// <summary>
    /// Every action name used in the CCSOperObject table has a record here; telegram records carry
    /// the same first byte in both tables, for example TlgrReadParam with 140.
    /// </summary>
    public class CCSAforP30Action
    {
      /// <summary>
      /// Read-only in the same way as the operation table. The second byte runs from 1 to 50 in
      /// list order, so the record at index i has number i + 1. The name HMISelectBayKey occurs
      /// twice, as number 7 with CSARead and as number 44 with CSAOperate, and ActivateSubset (24)
      /// stands beside ActivateSubset1 to 4 (40 to 43).
      /// </summary>
      public readonly IList<CRecCSAction> m_CSActionsTabPreDef = new System.Collections.ObjectModel.ReadOnlyCollection<CRecCSAction>(
                       new[] 
                            {
                                new CRecCSAction( "TlgrReadParam", 
                                        (byte)140,(byte)1,"CSARead" ),
                                new CRecCSAction( "TlgrWriteBinParam", 
                                        (byte)232,(byte)2, "CSAWrite"  ),
                                new CRecCSAction( "TlgrWriteAnaParam", 
                                        (byte)144,(byte)3,"CSAWrite" ),
                                new CRecCSAction( "TlgrGenCmd", 
                                        (byte)20,(byte)4,"CSAWrite" ),
                                new CRecCSAction( "TlgrFile", 
                                        (byte)204,(byte)5,"CSAWrite" ),
                                new CRecCSAction( "TlgrWriteTextParam", 
                                        (byte)203,(byte)6,"CSAWrite" ),
                                new CRecCSAction( "HMISelectBayKey", 
                                        (byte)0,(byte)7,"CSARead" ),
                                new CRecCSAction( "HMIReadKey", 
                                        (byte)0, (byte)8,"CSAView"  ),
                                new CRecCSAction( "HMIClearKey", 
                                        (byte)0,(byte)9,"CSAView" ),
                                new CRecCSAction( "HMIPageKey", 
                                        (byte)0,(byte)10,"CSAView" ),
                                new CRecCSAction( "HMIUpKey", 
                                        (byte)0,(byte)11,"CSAView" ),
                                new CRecCSAction( "HMIDownKey", 
                                        (byte)0,(byte)12,"CSAView" ),
                                new CRecCSAction( "HMILeftKey", 
                                        (byte)0,(byte)13,"CSAView" ),
                                new CRecCSAction( "HMIRightKey", 
                                        (byte)0,(byte)14,"CSAView" ),
                                new CRecCSAction( "HMIEnterKey", 
                                        (byte)0,(byte)15,"CSAWrite" ),
                                new CRecCSAction( "HMILclRmtKey", 
                                        (byte)0,(byte)16,"CSAOperate" ),
                                new CRecCSAction( "HMIOpenKey", 
                                        (byte)0,(byte)17,"CSAOperate" ),
                                new CRecCSAction( "HMICloseKey", 
                                        (byte)0,(byte)18,"CSAOperate" ),
                                new CRecCSAction( "HMIToggleMPAText", 
                                        (byte)0,(byte)19,"CSAView" ),
                                new CRecCSAction( "TimeSynch", 
                                        (byte)6,(byte)20,"CSAWrite" ),
                                new CRecCSAction( "GeneralInterrogtn", 
                                        (byte)7,(byte)21,"CSAView" ),
                                new CRecCSAction( "Measurements1", 
                                        (byte)3,(byte)22,"CSAView" ),
                                new CRecCSAction( "Measurements2", 
                                        (byte)9,(byte)23,"CSAView" ),
                                new CRecCSAction( "ActivateSubset", 
                                        (byte)32,(byte)24,"CSAWrite" ),
                                new CRecCSAction( "ReadDump", 
                                        (byte)187,(byte)25,"CSARead" ),
                                new CRecCSAction( "UploadFile", 
                                        (byte)0,(byte)26,"CSAUpload" ),
                                new CRecCSAction( "DownloadFile", 
                                        (byte)0,(byte)27,"CSADownload" ),
                                new CRecCSAction( "DeleteFile", 
                                        (byte)0,(byte)28,"CSADelete" ),
                                new CRecCSAction( "HMIClearReadKey", 
                                        (byte)0,(byte)29,"CSAFileMngt" ),
                                new CRecCSAction( "HMISelectSignalKey", 
                                        (byte)0,(byte)30,"CSARead" ),
                                new CRecCSAction( "HMIClearSignalKey", 
                                        (byte)0,(byte)31,"CSAWrite" ),
                                new CRecCSAction( "IdentRequestCU", 
                                        (byte)16,(byte)32,"CSARead" ),
                                new CRecCSAction( "IdentRequestFCB", 
                                        (byte)16,(byte)33,"CSARead" ),
                                new CRecCSAction( "ReadoutFault", 
                                        (byte)24,(byte)34,"CSARead" ),
                                new CRecCSAction( "ReadoutFaultAck", 
                                        (byte)25,(byte)35,"CSARead" ),
                                new CRecCSAction( "ChangePassw1", 
                                        (byte)203, (byte)36,"CSAWrite"  ),
                                new CRecCSAction( "ChangePassw2", 
                                        (byte)203,(byte)37, "CSAWrite"  ),
                                new CRecCSAction( "ChangePassw3", 
                                        (byte)203,(byte)38, "CSAWrite"  ),
                                new CRecCSAction( "ChangePassw4", 
                                        (byte)203,(byte)39, "CSAWrite"  ),
                                new CRecCSAction( "ActivateSubset1", 
                                        (byte)32,(byte)40,"CSAWrite" ),
                                new CRecCSAction( "ActivateSubset2", 
                                        (byte)32,(byte)41,"CSAWrite" ),
                                new CRecCSAction( "ActivateSubset3", 
                                        (byte)32,(byte)42,"CSAWrite" ),
                                new CRecCSAction( "ActivateSubset4", 
                                        (byte)32,(byte)43,"CSAWrite" ),
                                new CRecCSAction( "HMISelectBayKey", 
                                        (byte)32,(byte)44,"CSAOperate" ),

                                new CRecCSAction( "HMIFunctionKey1", 
                                        (byte)0,(byte)45,"CSAOperate" ),

                                new CRecCSAction( "HMIFunctionKey2", 
                                        (byte)0,(byte)46,"CSAOperate" ),

                                new CRecCSAction( "HMIFunctionKey3", 
                                        (byte)0,(byte)47,"CSAOperate" ),

                                new CRecCSAction( "HMIFunctionKey4", 
                                        (byte)0,(byte)48,"CSAOperate" ),

                                new CRecCSAction( "HMIFunctionKey5", 
                                        (byte)0,(byte)49,"CSAOperate" ),
                                
                                new CRecCSAction( "HMIFunctionKey6", 
                                        (byte)0,(byte)50,"CSAOperate" )
                            }
                                  );

      /// <summary>
      ///  Construtor for CCSAforP30Action - Call of base class constructor
      /// </summary>
      public CCSAforP30Action()
      {
      }
      /// <summary>
      ///  <remarks>
      /// 
      /// Gets the number Of Pre defined CSActions of type CCSAforP30Action
      /// </remarks>
      /// </summary>
      /// <returns>The number of pre defined CSActions</returns>
      public int getNumberOfPreDefCSActions()
      {
        // Returns 50, the size of the fixed table.
        return (m_CSActionsTabPreDef.Count);
      }

    };

    /// <summary>
    /// Keeps three header lines by position: 0 user comment, 1 device info, 2 file info. The
    /// setters overwrite one slot each and never change the count.
    /// </summary>
    public class TFileHeader
    {
      /// <summary>
      /// Holds exactly three entries once constructed; every accessor below indexes slots 0 to 2
      /// directly.
      /// </summary>
      private List<string> m_LDModFileHeader;
      /// <summary>
      /// Constructor for the class TFileHeader
      /// </summary>
      public TFileHeader()
      {
        // The capacity of 3 only sizes the buffer; the three Add calls are what make indices 0 to
        // 2 valid, and without them each setter would throw ArgumentOutOfRangeException.
        m_LDModFileHeader = new List<string>(3);
        m_LDModFileHeader.Add("");  // User comment
        m_LDModFileHeader.Add("");  // P30 Device info
        m_LDModFileHeader.Add("");  // P30DME File info
      }

	  /// <summary>
      /// clear the header
      /// </summary>
      public void clear()
      {
        // Each slot is reset to an empty string instead of clearing the list, so the three indices
        // stay valid for the setters.
        m_LDModFileHeader[0]="";
        m_LDModFileHeader[1]="";
        m_LDModFileHeader[2]="";
      }
	  /// <summary>
      /// Set user comment
      /// </summary>

      public void setUserComment(String strLine)
      {
        // The argument is stored as given, null included, and getUserComment returns it unchanged.
        m_LDModFileHeader[0] = strLine;
      }
	  /// <summary>
      /// Set device info
      /// </summary>
      public void setDeviceInfo(String strLine)
      {
        // A null stored here makes getDeviceInfo throw NullReferenceException at its Contains
        // call.
        m_LDModFileHeader[1] = strLine;
      }
	  /// <summary>
      /// Set File info
      /// </summary>
      public void setFileInfo(string strLine)
      {
        // Stored as given; getFileInfo returns it without the version repair that the device line
        // gets.
        m_LDModFileHeader[2] = strLine;
      }
	  /// <summary>
      /// Get user comment
      /// </summary>
      public string getUserComment()
      {
        string sRet = "";
        if (m_LDModFileHeader.Count >= 3)
        {
          // Returned as stored, with no processing.
          sRet = m_LDModFileHeader[0];
        }
        return sRet;
      }
	  /// <summary>
      /// Get device info
      /// </summary>
      public string getDeviceInfo()
      {
        
        // Reading the device line can rewrite it: a line without ".00" goes through CheckAndChange
        // and the result is stored back, so later calls see the repaired text. A repaired line
        // then contains ".00" and is returned untouched, while a line the repair cannot change is
        // checked again on every call.
        if (m_LDModFileHeader.Count >= 3)
        {
			// Contains looks at the whole line, not just the version field, so a ".00" anywhere,
			// for example in a date or a second number, skips the repair even when the field at
			// offset 12 is malformed.
			if (m_LDModFileHeader[1].Contains(".00") ==true )
			{
               m_LDModFileHeader[1] = m_LDModFileHeader[1];
			}
			else
			{
              m_LDModFileHeader[1]=CheckAndChange(m_LDModFileHeader[1]);
			}
        }

        // Returns the slot after any rewrite made above.
        return m_LDModFileHeader[1];
		
      }
      /// <summary>
      /// V 2.00.xx P30DME does not handle file header correctly - the CsDMod class provides a work around
      /// check for version and changes data accordingly
      /// </summary>
      private string CheckAndChange(string deviceInfo)
      {

        // The prefix "Daten-Rev:  " is 12 characters, so the version field is read at offsets 12
        // to 17; the line's first 12 characters are not compared with the prefix.
        int preText = "Daten-Rev:  ".Length;
        // A line shorter than 18 characters holds no version field and is returned unchanged.
        if (deviceInfo.Length < preText + 6)
        {
          // This guard keeps the Substring below from throwing ArgumentOutOfRangeException on a
          // shorter line.
          return deviceInfo;
        }
        // Example: for "Daten-Rev:  640   xyz" the field is "640   ".
        string fromDev = deviceInfo.Substring(preText,6);

        // The original line is returned unless a branch below builds a replacement.
        string sRet = deviceInfo;


        // A version counts as valid when it has a dot followed by text that parses as an int.
        // Anything else with at least 3 characters falls through to the ".00" repair.
        if (CheckDeviceInfo(fromDev) == false && fromDev.Trim().Length >= 3)          //not valid version number
        {                                                 // check for version.00
          // The parsed value itself is not used; only whether TryParse succeeds decides the
          // branch.
          int tval = 0;
          // Takes the first three characters of the trimmed field.
          string strToChange = fromDev.Trim().Substring(0, 3);
          // Example: field "640   " has no dot, trims to "640", parses, and the line is rewritten
          // with "640.00". A field " 64   " trims to "64", which is shorter than three characters,
          // so it is left as it is.
          if ((int.TryParse(strToChange, out tval)) == true)
          {
            // Replace acts on every occurrence of the six-character field text anywhere in the
            // line, not only on the one at offset 12; the three characters plus ".00" are again
            // six characters, so each occurrence keeps its length.
            sRet = deviceInfo.Replace(fromDev, strToChange + ".00");
          }
          else if (fromDev.IndexOf("6") >= 0 && fromDev.IndexOf("6") <= fromDev.Length - 3)
          {
            // Example: field "V640  " becomes "640.00", the three characters from its first "6"
            // with ".00", so the field keeps its six characters. A field without a "6" that two
            // more characters follow is left as it is.
            string changeVal = fromDev.Substring(fromDev.IndexOf("6"), 3);
            // Example: field "V6.x  " fails CheckDeviceInfo because "x  " does not parse, and its
            // first three trimmed characters "V6." do not parse either; the first "6" is at index
            // 1, so "6.x" is taken and the field becomes "6.x.00".
            sRet = deviceInfo.Replace(fromDev, changeVal + ".00");
          }



        }

       // A valid field, a trimmed field shorter than three characters, or a field with no usable
       // digits and no suitable "6" all come back unchanged.
       return sRet;
      }
      /// <summary>
      /// Check whether version number has been correctly in the device
      /// </summary>
      private bool CheckDeviceInfo(string versionInfo)
      {
        // Only the success of the parse is used; the parsed number is discarded.
        int tval = 0;
        bool bRet = false;
        
          // Without a dot the field is never valid, so "640   " is sent on to the repair.
          if (versionInfo.Contains(".") == true)
          {
            // Only the text after the first dot is tested. For "6.40  " that is "40  ", which
            // int.TryParse accepts because trailing white space is allowed. "640.  " gives "  "
            // and a dot in the last position gives an empty string, and both fail. Nothing before
            // the dot is checked, so "ab.12 " counts as valid.
            bRet = int.TryParse(versionInfo.Substring(versionInfo.IndexOf(".") + 1), out tval);
          }
        return bRet;
      }

	  /// <summary>
      /// get File info
      /// </summary>
      public string getFileInfo()
      {
        string sRet = "";
        if (m_LDModFileHeader.Count >= 3)
        {
          // Returned as stored; unlike slot 1, it is never rewritten on read.
          sRet = m_LDModFileHeader[2];
        }
        return sRet;
      }

	 
    };
	  // Structure to save a Dmod table description  
    private struct TDModFileTables
    {
      public int iTabID;
      public int iNrOfRecords;
      public int iRecordLen;
      public bool bRegularTable; 
    };

	  // Structure to save a function/information key
    private struct TFunInfKey
    {
      public int iFun;
      public int iInf;
    };

    // Structure to save rootobject normlogik data
    public struct  TLogikTab
    {
        /// <summary>
        /// Because this is a struct, copying a TLogikTab copies the references to aIndex and aOp,
        /// so both copies share the same arrays. The count is kept as a separate field, at most
        /// 65535 as a ushort.
        /// </summary>
        public ushort anzItems;
        public ushort[] aIndex;
        public Byte[] aOp;

    };


    public struct TMPA
    {
      public int x;
      public int y;
    };
    public struct TParamWert
    {
      public int wert;    ///< Actual value
      public int undef;   ///< Default value
    };
    public struct TTextMPTab
    {
      /// <summary>
      /// TTextMPTab and TTextMPTab2 are distinct types with the same single field, so a value of
      /// one does not convert to the other.
      /// </summary>
      public string text;
    };

    public struct TTextMPTab2
    {
      public  string text;
    };

    /// <summary>
    /// eUWTMADDyn and eUNichtAnzeigen are aliases with values 0 and 1, so they compare equal to the
    /// MPTXT names, and Enum.ToString for 0 or 1 may yield either name.
    /// </summary>
    public enum TeCtrlUnit
    {
      MPTXT_withUnit = 0,
      MPTXT_withoutUnit = 1,
      eUWTMADDyn = MPTXT_withUnit,
      eUNichtAnzeigen = MPTXT_withoutUnit

    };

	/// <summary>
	///  Control akkess object types
	/// </summary>
    public enum TenAccessObject
    {
       // ACR DEFINE
       eeCSO_NotAssigned=0,
       eeCSO_SystemLogin=1,
       eeCSO_SystemConfig=2,
       eeCSO_SystemCmd=3,
       eeCSO_ProtectionConfig=4,
       eeCSO_ProtectionParam=5,
       eeCSO_ProtectionMetering=6,
       eeCSO_ControlConfig=7,
       eeCSO_ControlParam=8,
       eeCSO_ControlCmd=9,
       eeCSO_Default=10,
       eeCSO_SystemHMI=11,
       eeCSO_SystemWebPage=12,
       eeCSO_SystemCommEthernet=13,
       eeCSO_SystemCommSerial=14,
       eeCSO_ProtectionCmd=15,
       eeCSO_SystemHMICmd=16,
	   eeCSO_SystemListTransfer=17,

       /// <summary>
       /// The user objects take 18 to 22, continuing the run from 0 to 22 without gaps;
       /// eeCSO_Acl_free stands apart at 99, so the values 23 to 98 have no name.
       /// </summary>
       eeCSO_UserCfgObject1=18,
       eeCSO_UserCfgObject2=19,
       eeCSO_UserCfgObject3=20,
       eeCSO_UserCfgObject4=21,
       eeCSO_UserCfgObject5=22,
       eeCSO_Acl_free=99
      
    };

	/// <summary>
    ///  Types of datapoints
	/// </summary>
    public enum TenDPTyp
    {
      enDPTYP_UNDEF = 0,
      enDPTYP_ANALOG = 1,
      enDPTYP_AUSWAHLTAB = 2,
      enDPTYP_KONFIGTAB = 3,
      enDPTYP_MAUSN = 4,
      enDPTYP_LOGIK = 5,
      enDPTYP_EMW_A= 6,
      enDPTYP_EMW_T = 7,
      enDPTYP_RESET= 8,
      enDPTYP_DNP = 9,
      enDPTYP_BITSTREAM = 10,
	  enDPTYP_TEXT = 11,

      // types of a datapoint derived from its address type (getDPTyp), given as the type above they are handled like
      UNDEF = enDPTYP_UNDEF,
      /// <summary>
      /// Each alias has the numeric value of the type it maps to, so BINARY equals enDPTYP_ANALOG,
      /// and a switch cannot list both as separate case labels because the compiler rejects
      /// duplicate labels.
      /// </summary>
      BINARY = enDPTYP_ANALOG,
      INTWERT = enDPTYP_ANALOG,
      REALWERT = enDPTYP_ANALOG,
      BASICFWERT = enDPTYP_ANALOG,
      ALPHAWERT = enDPTYP_ANALOG,
      IPADRWERT = enDPTYP_ANALOG,
      ENS = enDPTYP_AUSWAHLTAB,
      HITOLO = enDPTYP_KONFIGTAB,
      USTAND = enDPTYP_MAUSN,
      CP56Time2a = enDPTYP_EMW_A,
      MP_aus = enDPTYP_EMW_T,
      SPQUIT = enDPTYP_RESET,
      QUALITAET = enDPTYP_BITSTREAM,
      // getIndex handles LL unlike enDPTYP_DNP and WKS unlike QUALITAET: types of their own
      LL = 12,
      WKS = 13
    };
    public enum TenMsgType
    {
      /// <summary>
      /// 1, 2 and 4 are separate bits but the enum has no Flags attribute, so no name stands for 3,
      /// and ToString of a combined value such as 5 prints only the number.
      /// </summary>
      enUndef = 0,
      enCompatible = 1,
      enPrivate = 2,
      enPrivateCompatTI = 4
    };
    }
}
