/*
 * Writes a device's settings tree to a text file in CAPE or CSV form: a block of "%Key: value"
 * header lines, then one row of eight quoted, comma-separated fields per exported setting,
 * followed by "index, text" rows for settings that carry a list of choices. Export opens the file,
 * writes the header, then walks each top-level element, and WriteElement, WriteSettingsGroup and
 * WriteSetting recurse depth-first through groups. The writer and number format are kept in fields
 * that Export sets, so the writing helpers work only while Export runs. Cancellation is checked
 * before the file is opened, between top-level elements and at the end, and a cancel after writing
 * deletes the file. The FindSetting/FindElement helpers search the same tree to fill in the
 * header's firmware line.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Globalization;
using System.Text;
using System.IO;
using System.Diagnostics;

using Studio.Data.Library;
using Studio.Data.Model.Configuration;

namespace Studio.Data.Driver.File
{
    /// <summary>
    /// Export-only file handler; Import always reports failure, and progress and cancellation come
    /// from the AFileProgressed base.
    /// </summary>
    public class AFileSettings2CAPE : AFileProgressed, IFileExport
    {
        /// <summary>
        /// Device whose ProtocolType chooses the header relay type and the address format, and
        /// whose model and serial go into the header.
        /// </summary>
        DataDevice mContextDevice;
        AFileSetting mSettingsFile;
        /// <summary>
        /// Open only inside Export, from file creation until the finally block closes it and sets
        /// it back to null.
        /// </summary>
        StreamWriter mStreamWriter;
        //
        bool mExportReadOnly;
        bool mExportHidden;
        /// <summary>
        /// Selects "CSV" or "CAPE" in the header; CSV also prefixes names with the parent name, and
        /// CAPE prefixes the list entries of IEC103 DP tab types.
        /// </summary>
        bool mIsCSVFileType;
        //
        bool mIsHexadecimalAddress;
        //
        NumberFormatInfo mFormat;

        /// <summary>
        /// Only stores its arguments; nothing is written until Export is called.
        /// </summary>
        public AFileSettings2CAPE( DataDevice pContextDevice,
                                                    AFileSetting pFile,
                                                    bool bExportReadOnly,
                                                    bool bExportHidden,
                                                    bool bIsCSVFileType,
                                                    bool bIsHexadecimalAddress )
        {
            // Set to true only after every field has been assigned, so the finally block calls
            // Dispose(true) only when the body threw, as it does for a null settings file.
            bool bError = false;

            try
            {
                if( pFile == null )
                {
                    Debug.Fail("Settings file handler is null.");
                    throw new Exception("Settings file handler is null.");
                }

                mContextDevice = pContextDevice;
                mSettingsFile = pFile;
                //
                mExportReadOnly = bExportReadOnly;
                mExportHidden = bExportHidden;
                mIsCSVFileType = bIsCSVFileType;
                //
                mIsHexadecimalAddress = bIsHexadecimalAddress;

                bError = true;
            }
            finally
            {
                if( bError == false )
                {
                    Dispose( true );
                }
            }
        }
        //

        public virtual bool Export()
        {
            Debug.WriteLine("");
            Debug.WriteLine(" * CAPE INFO : Export");
            Debug.WriteLine("");
            //
            string  sFullPath = System.IO.Path.Combine( FilePath, FileName );

            // The system default code page is only logged for diagnostics; the file itself is
            // written with the code page chosen below.
            Encoding defaultenc = Encoding.GetEncoding(0);                                      //  ANSI default code page
            Debug.WriteLine(" * CAPE INFO : Encoding (default)  : CodePage     : " + defaultenc.CodePage);
            Debug.WriteLine(" * CAPE INFO : Encoding (default)  : BodyName     : " + defaultenc.BodyName);
            Debug.WriteLine(" * CAPE INFO : Encoding (default)  : EncodingName : " + defaultenc.EncodingName);

            // The file is always written as Windows-1252 whatever the system code page is, so
            // characters outside that code page cannot be stored as themselves.
            Encoding enc = Encoding.GetEncoding(1252);                                           //  ANSI Latin 1 (Western European (Windows))
            Debug.WriteLine(" * CAPE INFO : Encoding (for file) : CodePage     : " + enc.CodePage);
            Debug.WriteLine(" * CAPE INFO : Encoding (for file) : BodyName     : " + enc.BodyName);
            Debug.WriteLine(" * CAPE INFO : Encoding (for file) : EncodingName : " + enc.EncodingName);

            //  Check if we have cancelled this operation
            if (IsProccessCanceled())
            {
                Debug.WriteLine(" * CAPE INFO : Export cancelled.");
                return false;
            }

            //  Create file
            StreamWriter    pFile =        new StreamWriter(sFullPath, false, enc);
            // Stored in the field because WriteHeader and every row writer write through
            // mStreamWriter rather than through this local.
            mStreamWriter = pFile;
            if (pFile == null)
            {
                Debug.WriteLine(" * CAPE ERROR : Cannot open settings file for writting.");
                return false;
            }

            // CRLF line ends are forced, so the output does not depend on the platform's default
            // newline.
            pFile.NewLine = "\r\n";

            //  This is for floating point numbers.
            //  The information we have uses a dot (.) for the decimal separator.
            //  The regional settings of the operating system may differ, and
            //  due to this we need a static number format so we always use the right separator.
            NumberFormatInfo    pFormat =    new NumberFormatInfo();
            // Shared with FormatNumericValueAndUnit and FormatNumericValue, which parse and print
            // numbers with it; it must be set before the first row is written.
            mFormat = pFormat;
            pFormat.NumberDecimalSeparator = ".";

            //  Write CAPE file header
            WriteHeader();

            // Cancellation is tested before each top-level element but not inside a group, so a
            // large group is always written in full once it has started.
            try
            {
                //  Enum all settings
                for ( int i = 0; i < mSettingsFile.SettingsCollection.Count && !IsProccessCanceled(); ++i )
                {
                    ISettingElement pElem =     mSettingsFile.SettingsCollection.GetChild(i);

                    //  Write CAPE row
                    WriteElement(pElem);
                }
            }
            catch (Exception pException)
            {
                // An exception from any row ends the export early, is logged, and makes Export
                // report failure.
                Debug.WriteLine(" * CAPE ERROR : Exception : " + pException.Message);
                return false;
            }
            finally
            {
                //  Close the settings file
                mStreamWriter.Close();
                // The finally block closes the file on success, on exception and on cancellation
                // alike, so the delete below never hits an open handle from this writer.
                mStreamWriter = null;
            }

            //  Check if we have cancelled this operation
            if (IsProccessCanceled())
            {
                //  Remove the file because its faulty
                try
                {
                    // A failed delete is only logged, and the method still reports the cancel as
                    // false.
                    System.IO.File.Delete(sFullPath);
                }
                catch (Exception pException)
                {
                    Debug.WriteLine(" * CAPE ERROR : Exception : " + pException.Message);
                }
                //
                Debug.WriteLine(" * CAPE INFO : Export cancelled.");
                return false;
            }

            Debug.WriteLine("");
            Debug.WriteLine(" * CAPE INFO : Export successful");
            Debug.WriteLine("");
            return true;
        }


        /// <summary>
        /// No import support: the result is always false.
        /// </summary>
        public virtual bool Import()
        {
            return false;
        }
        //


        void WriteHeader()
        {
            // Writes eight header lines of the form "%Key: value"; a null value, such as the relay
            // type and firmware for a protocol not handled below, leaves the text after the colon
            // empty.
            string sFileType;

            if (mIsCSVFileType == true)
            {
                sFileType = "CSV";
            }
            else
            {
                sFileType = "CAPE";
            }


            // The format version is fixed at "1" whatever the file type.
            string sFileFormatVersion = "1";

            string sDeviceType = null;

            string sModelNumber = mContextDevice.PresentedModel;

            string sSoftwareVersion = null;

            string sSerialNumber = mContextDevice.Serial;

            string sIncludeReadOnly;
            if (mExportReadOnly == true)
            {
                sIncludeReadOnly = "1";
            }
            else
            {
                sIncludeReadOnly = "0";
            }
            //
            string sIncludeHidden;
            if (mExportHidden == true)
            {
                sIncludeHidden = "1";
            }
            else
            {
                sIncludeHidden = "0";
            }
            //


            //  R E L A Y   T Y P E

            switch (mContextDevice.ProtocolType)
            {
                // For Courier the firmware is read from the setting at column 0x00, row 0x11;
                // Modbus and IEC 60870-5-103 look it up by the exact name "Software version"
                // instead.
                case PROTOCOL.PROTOCOL_C50:
                {
                    sDeviceType = "COURIER";
                    ISetting pSetting = FindSetting(Convert.ToInt32(0x00), Convert.ToInt32(0x11));
                    if( pSetting != null )
                    {
                        sSoftwareVersion = pSetting.Value;
                    }
                    break;
                }

                case PROTOCOL.PROTOCOL_MODBUS:
                {
                    sDeviceType = "MODBUS";
                    // FindSetting compares against each setting's trimmed name, case-sensitively,
                    // and takes the first depth-first match.
                    ISetting pSetting = FindSetting("Software version");
                    if (pSetting != null)
                    {
                        sSoftwareVersion = pSetting.Value;
                    }
                    break;
                }

                case PROTOCOL.PROTOCOL_C103:
                {
                    sDeviceType = "IEC60870-103";
                    ISetting pSetting = FindSetting("Software version");
                    if (pSetting != null)
                    {
                        sSoftwareVersion = pSetting.Value;
                    }
                    break;
                }
            }

            //  Write header
            mStreamWriter.WriteLine("%" + "FileType" + ": " + sFileType);
            mStreamWriter.WriteLine("%" + "FormatVersion" + ": " + sFileFormatVersion);
            mStreamWriter.WriteLine("%" + "RelayType" + ": " + sDeviceType);
            mStreamWriter.WriteLine("%" + "ModelNumber" + ": " + sModelNumber);
            mStreamWriter.WriteLine("%" + "Firmware" + ": " + sSoftwareVersion);
            mStreamWriter.WriteLine("%" + "SerialNumber" + ": " + sSerialNumber);
            mStreamWriter.WriteLine("%" + "IncludeReadOnly" + ": " + sIncludeReadOnly);
            mStreamWriter.WriteLine("%" + "IncludeHidden" + ": " + sIncludeHidden);
        }


        /// <summary>
        /// Dispatches an element to the group or setting writer; a null element is only reported as
        /// false, while any exception is logged together with the element and then rethrown, so a
        /// single bad row ends Export.
        /// </summary>
        bool WriteElement(ISettingElement element)
        {
            if (element == null)
            {
                return false;
            }

            bool bSucceeded = false;

            try
            {
                //  Is this a group ?
                if (element.IsGroup == true)
                {
                    bSucceeded = WriteSettingsGroup(element);
                }
                else
                {
                    //  Setting only
                    bSucceeded = WriteSetting(element);
                }
            }
            catch (Exception pException)
            {
                Debug.WriteLine(" * CAPE ERROR : Exception : " + pException.Message + " : " + element.ToString() );
                throw;
            }

            return bSucceeded;
        }


        /// <summary>
        /// Writes each child of the group in order and ignores the children's results, so it
        /// returns true for any ASettingsGroup, even when some children were skipped.
        /// </summary>
        bool WriteSettingsGroup(ISettingElement group)
        {
            ASettingsGroup pGroup = group as ASettingsGroup;
            if (pGroup == null)
            {
                return false;
            }

            //  For each element
            //
            if (0 < pGroup.Count)
            {
                for (int i = 0; i < pGroup.Count; i++)
                {
                    //  Recurse
                    this.WriteElement(pGroup.GetChild(i));
                }
            }

            return true;
        }


        /// <summary>
        /// Returns true both when a row is written and when the setting is skipped on purpose;
        /// false only when the element is not an ISetting.
        /// </summary>
        bool WriteSetting(ISettingElement setting)
        {
            ISetting pSetting = setting as ISetting;
            if (pSetting == null)
            {
                return false;
            }

            // Hidden settings are dropped together with their list rows unless hidden export was
            // requested.
            if (mExportHidden == false && pSetting.Visible == false)
            {
                Debug.WriteLine(" * CAPE WARNING : Skip           : Setting is hidden          [" + pSetting.Column.ToString("X02") + pSetting.Row.ToString("X02") + "] " + pSetting.Name);
                return true;
            }

            // A setting whose Enabled flag is false counts as read-only; when it is exported
            // anyway, its minimum, maximum and step are blanked further down.
            if (mExportReadOnly == false && pSetting.Enabled == false)
            {
                Debug.WriteLine(" * CAPE WARNING : Skip           : Setting is read-only       [" + pSetting.Column.ToString("X02") + pSetting.Row.ToString("X02") + "] " + pSetting.Name);
                return true;
            }

            // Settings not marked for CAPE export are skipped without a log line, whatever the
            // hidden and read-only options say.
            if (pSetting.CapeExportable == false)
            {
                return true;
            }


            //  Setting column and row
            //
            string sAddress = string.Empty;

            // Hexadecimal mode joins two hex digits of column and row with no separator: column
            // 0x0A, row 0x03 gives "0A03".
            if( mIsHexadecimalAddress == true )
            {
                sAddress = string.Format("{0}{1}", pSetting.Column.ToString("X02"), pSetting.Row.ToString("X02"));
            }
            else
            {
                switch (mContextDevice.ProtocolType)
                {
                    // Courier writes hex column and row with a dot: column 0x0A, row 0x03 gives
                    // "0A.03".
                    case PROTOCOL.PROTOCOL_C50:
                    {
                        sAddress = string.Format("{0}.{1}", pSetting.Column.ToString("X02"), pSetting.Row.ToString("X02"));
                        break;
                    }

                    // Modbus uses only the column, as four hex digits, and ignores the row: column
                    // 300 gives "012C".
                    case PROTOCOL.PROTOCOL_MODBUS:
                    {
                        sAddress = string.Format("{0}", pSetting.Column.ToString("X04"));
                        break;
                    }

                    // IEC 60870-5-103 writes decimal with three digits each: column 10, row 3
                    // gives "010.003".
                    case PROTOCOL.PROTOCOL_C103:
                    {
                        sAddress = string.Format("{0}.{1}", pSetting.Column.ToString("D3"), pSetting.Row.ToString("D3"));
                        break;
                    }

                    // An unknown protocol leaves the address field empty.
                    default:
                    {
                        Debug.Assert(false);
                        break;
                    }
                };
            }

            //  Setting name
            //
            string sName = pSetting.Name;

            // In CSV output a setting named "Delay" under the group "Trip" is written as "Trip
            // Delay".
            if (pSetting.Parent != null && mIsCSVFileType == true)
            {
                sName = pSetting.Parent.Name + " " + pSetting.Name;
            }


            //  Display type
            //
            string sDisplay = pSetting.CapeType;
            //
            string sValue = string.Empty;
            string sUnit = string.Empty;
            //
            string sMinimum = string.Empty;
            string sMaximum = string.Empty;
            string sStep = string.Empty;

            string sUnhandled = string.Empty;

            // Power of ten of the value's unit prefix, set by FormatNumericValueAndUnit and used
            // to rescale minimum, maximum and step to the same prefix.
            int nValueMultiplier = 0;

            switch (pSetting.Type)
            {
                //  eUnhandled
                case ISetting.tagDataType.eUnhandled:
                {
                    // Unhandled types are given a fixed byte range of 0 to 255 with step 1.
                    sValue = pSetting.Value;
                    sUnit = pSetting.Unit;
                    sMinimum = "0";
                    sMaximum = "255";
                    sStep = "1";
                    break;
                }

                //  eNumber
                case ISetting.tagDataType.eNumber:
                {
                    sValue = pSetting.Value;
                    sUnit = pSetting.Unit;
                    sMinimum = pSetting.MinValue;

                    // With a list of choices, the maximum is the list's count rather than count
                    // minus 1, unlike the enum cases below.
                    if (pSetting.IndexStrings != null)
                    {
                        sMaximum = Convert.ToString(pSetting.IndexStrings.Count);
                    }
                    else
                    { 
                        sMaximum = pSetting.MaxValue;
                    }

                    sStep = "1";

                    // The minimum is rewritten as a binary string as wide as the value text: value
                    // "00000101" and minimum "3" give "00000011".
                    FormatBinaryValue(ref sMinimum, sValue.Length);

                    break;
                }

                //  eLineEdit
                case ISetting.tagDataType.eLineEdit:
                //  eClockTime
                case ISetting.tagDataType.eClockTime:
                {
                    sValue = pSetting.Value;
                    sUnit = pSetting.Unit;
                    sMinimum = pSetting.MinValue;
                    sMaximum = pSetting.MaxValue;
                    sStep = pSetting.StepSize;


                    // A text suffix on the value replaces the setting's unit, for example "100 ms"
                    // gives value "100" and unit "ms"; a value with no suffix keeps the original
                    // unit.
                    SeparateValueAndNonValue(ref sValue, ref sUnit);
                    //
                    SeparateValueAndNonValue(ref sMinimum, ref sUnhandled);
                    SeparateValueAndNonValue(ref sMaximum, ref sUnhandled);
                    SeparateValueAndNonValue(ref sStep, ref sUnhandled);

                    break;
                }

                //  eNumericValueAndUnit
                case ISetting.tagDataType.eNumericValueAndUnit:
                //  eNumericValue
                case ISetting.tagDataType.eNumericValue:
                //  eNumericV
                case ISetting.tagDataType.eNumericV:
                //  eLineEditAndUnit
                case ISetting.tagDataType.eLineEditAndUnit:
                {
                    sValue = pSetting.Value;
                    sUnit = pSetting.Unit;
                    sMinimum = pSetting.MinValue;
                    sMaximum = pSetting.MaxValue;
                    sStep = pSetting.StepSize;


                    // The value keeps its own prefix and is only reformatted: "1.5 kV" gives value
                    // "1.500000e+000", unit "kV" and multiplier 3. An empty or non-numeric value
                    // throws here, which ends the export.
                    FormatNumericValueAndUnit(ref sValue, ref sUnit, ref nValueMultiplier);
                    //
                    FormatNumericValue(ref sMinimum, nValueMultiplier);
                    FormatNumericValue(ref sMaximum, nValueMultiplier);
                    FormatNumericValue(ref sStep, nValueMultiplier);

                    break;
                }

                //  eScaleProportion
                case ISetting.tagDataType.eScaleProportion:
                {
                    sValue = pSetting.Value;
                    sUnit = pSetting.Unit;
                    sMinimum = pSetting.MinValue;
                    sMaximum = pSetting.MaxValue;
                    // Scale proportions are written with a step of "0", and only the value's
                    // suffix is kept as the unit.
                    sStep = "0";

                    SeparateValueAndNonValue(ref sValue, ref sUnit);
                    //
                    SeparateValueAndNonValue(ref sMinimum, ref sUnhandled);
                    SeparateValueAndNonValue(ref sMaximum, ref sUnhandled);
                    break;
                }

                //  eComboBoxOrTab
                case ISetting.tagDataType.eComboBoxOrTab:
                {
                    // Without a list of choices every field but address, name and display stays
                    // empty.
                    if (pSetting.IndexStrings == null)
                    {
                        break;
                    }

                    ReadOnlyCollection<string> preset = new ReadOnlyCollection<string>(pSetting.IndexStrings);
                    
                    // The value is replaced by its position in the list, using a case-sensitive
                    // comparison; with the list ["Off", "On"] and the value "On", the fields
                    // become value "1", unit "On", minimum "0" and maximum "1".
                    int nValueIndex = 0;
                    for (; nValueIndex < preset.Count; ++nValueIndex)
                    {
                        if (string.Compare(pSetting.Value, preset[nValueIndex]) == 0)
                        {
                            break;
                        }
                    }
                    //
                    if (nValueIndex < preset.Count)
                    {
                        // If the value is not in the list, the value field stays empty while the
                        // unit still shows the text.
                        sValue = nValueIndex.ToString();
                    }

                    sUnit = pSetting.Value;
                    sMinimum = "0";
                    sMaximum = Convert.ToString(pSetting.IndexStrings.Count - 1);
                    sStep = "1";

                    break;
                }

                //  ePasswordField
                case ISetting.tagDataType.ePasswordField:
                {
                    sValue = pSetting.Value;
                    sUnit = pSetting.Unit;

                    string sZero = "0";
                    sMinimum = sZero;
                    sMaximum = sZero;
                    sStep = sZero;
                    break;
                }

                //  eIpV4Address
                case ISetting.tagDataType.eIpV4Address:
                //  eIpSubnetMask
                case ISetting.tagDataType.eIpSubnetMask:
                //  eMacAddress
                case ISetting.tagDataType.eMacAddress:
                //  eAlphanumeric
                case ISetting.tagDataType.eAlphanumeric:
                {
                    // Network address and alphanumeric types are passed through unchanged, with no
                    // splitting or number formatting.
                    sValue = pSetting.Value;
                    sUnit = pSetting.Unit;
                    sMinimum = pSetting.MinValue;
                    sMaximum = pSetting.MaxValue;
                    sStep = pSetting.StepSize;
                    break;
                }

                //  eIntegratedUnit
                case ISetting.tagDataType.eIntegratedUnit:
                {
                    sValue = pSetting.Value;
                    sUnit = pSetting.Unit;
                    sMinimum = pSetting.MinValue;

                    if (pSetting.IndexStrings != null)
                    {
                        sMaximum = Convert.ToString(pSetting.IndexStrings.Count);
                    }
                    else
                    {
                        sMaximum = pSetting.MaxValue;
                    }

                    // Same as eNumber except that the step is "0".
                    sStep = "0";

                    FormatBinaryValue(ref sMinimum, sValue.Length);

                    break;
                }

                //  eEnum
                case ISetting.tagDataType.eEnum:
                {
                    if (pSetting.IndexStrings == null)
                    {
                        break;
                    }

                    ReadOnlyCollection<string> preset = new ReadOnlyCollection<string>(pSetting.IndexStrings);

                    int nValueIndex = 0;
                    for (; nValueIndex < preset.Count; ++nValueIndex)
                    {
                        if (string.Compare(pSetting.Value, preset[nValueIndex]) == 0)
                        {
                            break;
                        }
                    }
                    //
                    if (nValueIndex < preset.Count)
                    {
                        sValue = nValueIndex.ToString();
                    }

                    sUnit = pSetting.Value;
                    sMinimum = "0";
                    sMaximum = Convert.ToString(pSetting.IndexStrings.Count - 1);
                    sStep = "1";

                    break;
                }

                //  eTextualStringValue
                case ISetting.tagDataType.eTextualStringValue:
                {
                    sValue = pSetting.Value;
                    sUnit = pSetting.Unit;
                    sMinimum = pSetting.MinValue;
                    sMaximum = pSetting.MaxValue;
                    sStep = pSetting.StepSize;
                    break;
                }

                //  eEnumOrTab
                case ISetting.tagDataType.eEnumOrTab:
                //  eIec103FunctionTab
                case ISetting.tagDataType.eIec103FunctionTab:
                {
                    if (pSetting.IndexStrings == null)
                    {
                        break;
                    }

                    ReadOnlyCollection<string> preset = new ReadOnlyCollection<string>(pSetting.IndexStrings);

                    int i = 0;
                    for (; i < preset.Count; ++i)
                    {
                        if (string.Compare(pSetting.Value, preset[i]) == 0)
                        {
                            break;
                        }
                    }
                    //
                    if (i < preset.Count)
                    {
                        sValue = i.ToString();
                    }

                    sUnit = pSetting.Value;

                    sMinimum = "0";
                    sMaximum = Convert.ToString(pSetting.IndexStrings.Count - 1);
                    sStep = "1";
                    break;
                }

                //  eIntegerNumeric
                case ISetting.tagDataType.eIntegerNumeric:
                {
                    sValue = pSetting.Value;
                    sUnit = pSetting.Unit;

                    string sZero = "0";
                    sMinimum = sZero;
                    sMaximum = sZero;
                    sStep = "1";
                    //
                    break;
                }

                //  eCheckBox
                case ISetting.tagDataType.eCheckBox:
                {
                    sValue = pSetting.Value;
                    sUnit = pSetting.Unit;
                    //
                    string sZero = "0";
                    sMinimum = sZero;
                    sMaximum = sZero;
                    sStep = "1";
                    //
                    break;
                }

                // Any other type leaves value, unit and limits empty but still writes the row and
                // any list rows.
                default:
                {
                    int row = pSetting.Row;
                    int column = pSetting.Column;
                    Debug.WriteLine(" * CAPE ERROR : Setting type not handled [" + column.ToString("X02") + row.ToString("X02") + "] " + pSetting.Name + " ( " + pSetting.Type.ToString() + " )");
                    break;
                }
            }//switch (pSetting.Type)


            // Runs after the type switch so it overrides every branch, including the fixed limits
            // of unhandled and password settings.
            if (pSetting.Enabled == false)
            {
                string sEmpty = "";
                sMinimum = sEmpty;
                sMaximum = sEmpty;
                sStep = sEmpty;
            }

            //  Format to escape string quote inside strings
            sName = sName.Replace('"', '\'');

            // Double quotes become apostrophes so that a name or value cannot end its quoted field
            // early; the other fields are written as they are.
            sValue = sValue.Replace('"', '\'');


            switch (pSetting.Type)
            {
                //  eNumericV
                case ISetting.tagDataType.eNumericV:
                //  eLineEditAndUnit
                case ISetting.tagDataType.eLineEditAndUnit:
                //  eTextualStringValue
                case ISetting.tagDataType.eTextualStringValue:
                //  eEnumOrTab
                case ISetting.tagDataType.eEnumOrTab:
                //  eIec103FunctionTab
                case ISetting.tagDataType.eIec103FunctionTab:
                //  eIntegerNumeric
                case ISetting.tagDataType.eIntegerNumeric:
                //  eCheckBox
                case ISetting.tagDataType.eCheckBox:
                {
                    // A blank unit is not searched for, because " " + "" would match the value's
                    // last space and cut it; with value "10 s" and unit "s" the value becomes
                    // "10".
                    int nUnitIndex = sUnit.Trim().Length == 0 ? -1 : sValue.LastIndexOf(" " + sUnit);
                    if (0 <= nUnitIndex)
                    {
                        sValue = sValue.Substring(0, nUnitIndex);
                    }

                    sUnit = sUnit.Trim();
                    // Limits may carry a comma as the decimal separator; these types always leave
                    // the file with a dot.
                    sMinimum = sMinimum.Replace(',', '.');
                    sMaximum = sMaximum.Replace(',', '.');
                    sStep = sStep.Replace(',', '.');

                    break;
                }

                default:
                {
                    break;
                }
            }

            //  Write to CAPE file
            mStreamWriter.Write("\"" + sAddress + "\", ");
            // Each row holds address, name, display type, value, unit, minimum, maximum and step,
            // each quoted and separated by ", ".
            mStreamWriter.Write("\"" + sName + "\", ");
            mStreamWriter.Write("\"" + sDisplay + "\", ");
            mStreamWriter.Write("\"" + sValue + "\", ");
            mStreamWriter.Write("\"" + sUnit + "\", ");
            mStreamWriter.Write("\"" + sMinimum + "\", ");
            mStreamWriter.Write("\"" + sMaximum + "\", ");
            mStreamWriter.Write("\"" + sStep + "\"");
            mStreamWriter.WriteLine();


            //  Dropdown list items
            if (pSetting.IndexStrings != null)
            {
                //  This is in fact a dropdown list box
                //
                ReadOnlyCollection<string> preset = new ReadOnlyCollection<string>(pSetting.IndexStrings);

                // List rows follow the setting's own row for any setting that has IndexStrings,
                // whatever its type: a blank four-space address, the index, then the entry text.
                for (int i = 0; i < preset.Count; ++i)
                {
                    string sPresetPrefixed = "";

                    //  IEC103 is a special case with dropdown list predefined with the four characters nn.nn
                    if( mIsCSVFileType == false
                        && (
                               pSetting.Type == ISetting.tagDataType.eIec103DPSelectionTab
                            || pSetting.Type == ISetting.tagDataType.eIec103DPConfigTab
                        )
                    )
                    {
                        // Column and row are written in decimal here: column 5, row 12 and parent
                        // "Group" turn the entry "Off" into "5.12 Group Off". These two DP types
                        // have no case in the type switch, so their main row has empty value
                        // fields.
                        sPresetPrefixed += pSetting.Column;
                        sPresetPrefixed += ".";
                        sPresetPrefixed += pSetting.Row;
                        sPresetPrefixed += " ";
                        
                        if (pSetting.Parent != null)
                        {
                            sPresetPrefixed += pSetting.Parent.Name;
                            sPresetPrefixed += " ";
                        }
                    }
                    sPresetPrefixed += preset[i];

                    mStreamWriter.WriteLine("\"    \", \"" + i + "\", \"" + sPresetPrefixed + "\"");
                }
            }

            return true;
        }


        /// <summary>
        /// Depth-first search of the whole tree for the first setting whose trimmed name equals
        /// sName exactly; returns null if none matches.
        /// </summary>
        ISetting    FindSetting(string sName)
        {
            for (int i = 0; i < mSettingsFile.SettingsCollection.Count; ++i)
            {
                ISettingElement pElem = mSettingsFile.SettingsCollection.GetChild(i);
                ISettingElement pElemFound = FindElement(pElem, sName);
                //
                if (pElemFound != null)
                {
                    return pElemFound as ISetting;
                }
            }

            return null;
        }

        /// <summary>
        /// Depth-first search for the first setting at this column and row; returns null if none
        /// matches.
        /// </summary>
        ISetting FindSetting(int nColumn, int nRow)
        {
            for (int i = 0; i < mSettingsFile.SettingsCollection.Count; ++i)
            {
                ISettingElement pElem = mSettingsFile.SettingsCollection.GetChild(i);
                ISettingElement pElemFound = FindElement(pElem, nColumn, nRow);
                //
                if (pElemFound != null)
                {
                    return pElemFound as ISetting;
                }
            }

            return null;
        }

        /// <summary>
        /// A leaf is tested directly; anything flagged as a group is searched through its children.
        /// </summary>
        ISettingElement FindElement(ISettingElement pElem, string sName)
        {
            if (pElem == null)
            {
                return null;
            }

            if (pElem.IsGroup == false)
            {
                return CheckElement(pElem, sName);
            }

            return CheckElementsGroup(pElem, sName);
        }
        
        /// <summary>
        /// Does the same job for column and row, with the leaf test done inline.
        /// </summary>
        ISettingElement FindElement(ISettingElement pElem, int nColumn, int nRow)
        {
            if (pElem == null)
            {
                return null;
            }

            if (pElem.IsGroup == false)
            {
                ISetting pSetting = pElem as ISetting;

                if (pSetting == null)
                {
                    return null;
                }

                // The first setting found in tree order wins, so a duplicate address later in the
                // tree is never returned.
                if (pSetting.Column == nColumn
                    && pSetting.Row == nRow)
                {
                    return pElem;
                }

                return null;
            }

            return CheckElementsGroup(pElem, nColumn, nRow);
        }

        /// <summary>
        /// An element flagged as a group that is not an ASettingsGroup gives null, so its contents
        /// are not searched.
        /// </summary>
        ISettingElement CheckElementsGroup(ISettingElement  pElemGroup, string sName)
        {
            ASettingsGroup pGroup = pElemGroup as ASettingsGroup;
            if (pGroup == null)
            {
                return null;
            }

            for (int i = 0; i < pGroup.Count; i++)
            {
                ISettingElement pElem = FindElement(pGroup.GetChild(i), sName);
                
                if (pElem != null)
                {
                    return pElem;
                }
            }

            return null;
        }

        ISettingElement CheckElementsGroup(ISettingElement pElemGroup, int nColumn, int nRow)
        {
            ASettingsGroup pGroup = pElemGroup as ASettingsGroup;
            if (pGroup == null)
            {
                return null;
            }

            for (int i = 0; i < pGroup.Count; i++)
            {
                ISettingElement pElem = FindElement(pGroup.GetChild(i), nColumn, nRow);

                if (pElem != null)
                {
                    return pElem;
                }
            }

            return null;
        }

        /// <summary>
        /// Only the stored name is trimmed; sName must already be trimmed to match.
        /// </summary>
        static ISettingElement  CheckElement(ISettingElement pElem, string sName)
        {
            ISetting pSetting = pElem as ISetting;

            if (pSetting == null)
            {
                return null;
            }

            if (string.Compare(pSetting.Name.Trim(), sName) == 0)
            {
                return pElem;
            }

            return null;
        }

        static ISettingElement CheckElement(ISettingElement pElem, int nColumn, int nRow)
        {
            ISetting pSetting = pElem as ISetting;

            if (pSetting == null)
            {
                return null;
            }

            if (pSetting.Column == nColumn 
                && pSetting.Row == nRow)
            {
                return pElem;
            }

            return null;
        }

        /// <summary>
        /// Splits a leading run of digits, signs, '.', ',', 'e' and spaces from the text after it.
        /// "100 ms" gives sValue "100" and sNonValue "ms". An empty string, or one made only of
        /// those characters, is left untouched, and sNonValue keeps whatever the caller passed in.
        /// </summary>
        static void SeparateValueAndNonValue(ref string sValue, ref string sNonValue)
        {
            int value_end = 0;
            if (0 < sValue.Length)
            {
                for (; value_end < sValue.Length; ++value_end)
                {
                    if(         Char.IsDigit( sValue[value_end] )
                        ||      (sValue[value_end] == '+')
                        ||      (sValue[value_end] == '-')
                        ||      (sValue[value_end] == '.')
                        ||      (sValue[value_end] == ',')
                        ||      (sValue[value_end] == 'e')
                        ||      (sValue[value_end] == ' ')
                    )
                    {
                        //
                        //  Our number can contain on of:
                        //  - a digit
                        //  - plus sign
                        //  - dash/minus sign
                        //  - dot
                        //  - comma
                        //  - lower case e
                        //  - space
                        //
                    }
                    else
                    {
                        //
                        //  We found first character that is NOT part of our number ...
                        //
                        break;
                    }

                }//for (; value_end < sValue.Length; ++value_end)
                //
                if (value_end < sValue.Length)
                {
                    // Both parts are trimmed, so the space between number and unit goes away.
                    string sTemp = sValue.Substring(value_end);
                    sNonValue = sTemp;
                    sNonValue = sTemp.Trim();
                    //
                    string sTemp2 = sValue.Remove(value_end);
                    sValue = sTemp2;
                    sValue = sTemp2.Trim();
                }
            }//if (0 < sValue.Length)
        }

        /// <summary>
        /// Maps the first character of a unit to the power of ten of its prefix; only that
        /// character and sometimes the next one are read. "kV" gives 3, "ms" gives -3, "m/s" gives
        /// 0, and a unit with no prefix, null or an empty string gives 0.
        /// </summary>
        static int GetNumericValueMultiplier(string sMultiplier)
        {

            int nTen = 0;

            if(  false == string.IsNullOrEmpty(sMultiplier) )
            {
                //
                //  Check for case sensitive prefixes of number
                //
                switch( sMultiplier[0] )
                {
                    case 'E':
                    {
                        //  Scale factor E, nMultiplier 10¹⁸
                        nTen = 18;
                        break;
                    }

                    case 'G':
                    {
                        //  Scale factor G, nMultiplier 10⁹
                        nTen = 9;
                        break;
                    }

                    case 'M':
                    {
                        //  Scale factor M, nMultiplier 10⁶
                        nTen = 6;
                        break;
                    }

                    case 'P':
                    {
                        //  Not a prefix when followed by 'U'
                        if (sMultiplier.Length == 1 || sMultiplier[1] != 'U')
                        {
                            //  Scale factor P, nMultiplier 10¹⁵
                            nTen = 15;
                        }
                        break;
                    }

                    case 'T':
                    {
                        //  Scale factor T, nMultiplier 10¹²
                        nTen = 12;
                        break;
                    }

                    case 'Y':
                    {
                        //  Scale factor Y, nMultiplier 10²⁴
                        nTen = 24;
                        break;
                    }

                    case 'Z':
                    {
                        //  Scale factor Z, nMultiplier 10²¹
                        nTen = 21;
                        break;
                    }

                    case 'a':
                    {
                        //  Scale factor a, nMultiplier 10⁻¹⁸
                        nTen = -18;
                        break;
                    }

                    case 'f':
                    {
                        //  Not a prefix when followed by 't'
                        if (sMultiplier.Length == 1 || sMultiplier[1] != 't')
                        {
                            //  Scale factor f, nMultiplier 10⁻¹⁵
                            nTen = -15;
                        }
                        break;
                    }

                    case 'k':
                    {
                        //  Scale factor k, nMultiplier 10³
                        nTen = 3;
                        break;
                    }

                    case 'm':
                    {
                        //  Not a prefix when followed by 'i', 't' or '/'
                        if (sMultiplier.Length == 1
                            || (sMultiplier[1] != 'i' && sMultiplier[1] != 't' && sMultiplier[1] != '/'))
                        {
                            //  Scale factor m, nMultiplier 10⁻³
                            nTen = -3;
                        }
                        break;
                    }

                    case 'n':
                    {
                        //  Scale factor n, nMultiplier 10⁻⁹
                        nTen = -9;
                        break;
                    }

                    case 'p':
                    {
                        //  Scale factor p, nMultiplier 10⁻¹²
                        nTen = -12;
                        break;
                    }

                    case 'u':
                    {
                        //  Scale factor u, nMultiplier 10⁻⁶
                        nTen = -6;
                        break;
                    }

                    case 'y':
                    {
                        //  Not a prefix when followed by 'r'
                        if (sMultiplier.Length == 1 || sMultiplier[1] != 'r')
                        {
                            //  Scale factor y, nMultiplier 10⁻²⁴
                            nTen = -24;
                        }
                        break;
                    }

                    case 'z':
                    {
                        //  Scale factor z, nMultiplier 10⁻²¹
                        nTen = -21;
                        break;
                    }

                    default:
                    {
                        break;
                    }
                }
            }

            return nTen;
        }

        /// <summary>
        /// Trims both strings, moves the value's text suffix in front of the unit, records that
        /// suffix's prefix power in nBaseMultiplier, and rewrites the value in exponential form
        /// with a dot separator, such as "1.500000e+000". Parse errors are logged and rethrown.
        /// </summary>
        void FormatNumericValueAndUnit(ref string sValue, ref string sUnit, ref int nBaseMultiplier)
        {
            sValue = sValue.Trim();
            sUnit = sUnit.Trim();

            string sNonValue = null;
            sNonValue = "";
            //
            SeparateValueAndNonValue(ref sValue, ref sNonValue);
            //

            sUnit = sNonValue + sUnit;
            // Only the value's own suffix sets the base multiplier; a prefix that sits only in the
            // setting's Unit property gives 0.
            nBaseMultiplier = GetNumericValueMultiplier(sNonValue);
            
            double fTemp = 0;
            try
            {
                fTemp = Convert.ToDouble(sValue, mFormat);
            }
            catch (FormatException)
            {
                Debug.WriteLine(" * CAPE ERROR : Format Exception");
                throw;
            }
            catch (OverflowException)
            {
                Debug.WriteLine(" * CAPE ERROR : Overflow Exception");
                throw;
            }

            double fResult = fTemp;
            sValue = fResult.ToString("e", mFormat);
        }

        /// <summary>
        /// Parses a limit with its own suffix, converts it into the value's prefix by multiplying
        /// by 10^(its power minus the base power), and writes it in exponential form. "500 m" with
        /// base 0 gives 0.5, printed as "5.000000e-001".
        /// </summary>
        void FormatNumericValue(ref string sValue, int nBaseMultiplier)
        {
            sValue = sValue.Trim();

            string sNonValue = null;
            sNonValue = "";
            //
            SeparateValueAndNonValue(ref sValue, ref sNonValue);
            //

            int nMultiplier = GetNumericValueMultiplier(sNonValue);

            double fTemp = 0;
            try
            {
                fTemp = Convert.ToDouble(sValue, mFormat);
                int nExponent = nMultiplier - nBaseMultiplier;
                fTemp = Math.Pow(10, (double)nExponent) * fTemp;
            }
            catch (FormatException)
            {
                Debug.WriteLine(" * CAPE ERROR : Format Exception");
                throw;
            }
            catch (OverflowException)
            {
                Debug.WriteLine(" * CAPE ERROR : Overflow Exception");
                throw;
            }

            double fResult = fTemp;
            sValue = fResult.ToString("e", mFormat);
        }

        /// <summary>
        /// Parses sValue as an unsigned decimal and writes it as a zero-padded binary string nBits
        /// wide. If the number does not fit, the width becomes the first of 2, 4, 8, 16 or 32 bits
        /// that holds it: width 3 and value 20 give "00010100". Parse errors are logged and
        /// rethrown.
        /// </summary>
        static void FormatBinaryValue(ref string sValue, int nBits)
        {
            sValue = sValue.Trim();

            uint nTemp = 0;
            try
            {
                nTemp = Convert.ToUInt32(sValue);   // "00101"
            }
            catch (FormatException)
            {
                Debug.WriteLine(" * CAPE ERROR : Format Exception");
                throw;
            }
            catch (OverflowException)
            {
                Debug.WriteLine(" * CAPE ERROR : Overflow Exception");
                throw;
            }

            if ((((1 << Convert.ToInt32(nBits)) - 1)) < nTemp && nBits < 32)
            {
                // Widening restarts from 1 and doubles, so the new width is a power of two and
                // does not depend on the requested width.
                nBits = 1;
                do
                {
                    nBits = 2 * nBits;
                }
                while ((((1 << Convert.ToInt32(nBits)) - 1)) < nTemp && nBits < 32);
            }

            char[] sBinaryNumber = new char[nBits];

            {
                // Bits are filled from the lowest, right to left, so any width left over on the
                // left comes out as leading zeros.
                for (int i = nBits - 1; 0 <= i; --i )
                {
                    // 48 is the character '0'; OR-ing in the low bit gives '0' or '1'.
                    byte nChar0o1 = (byte)(48 | ((nTemp & 1) !=0 ? 1 : 0));
                    sBinaryNumber[i] = (char)nChar0o1;
                    //
                    nTemp = (nTemp >> 1);
                }
            }

            sValue = new string( sBinaryNumber );
        }

    }
}
