/*
 * Presents one Modbus menu cell, held as a native value struct behind a pointer, as a setting that
 * can be exported and imported. Type and Unit read that struct. When raw cell addressing is off,
 * they first refresh it through GetActualValue if the setting is modified or the struct's type is
 * still zero. Unit does this inside the shared monitor section. ExportParameters builds an
 * exchange structure whose layout follows Type. ImportParameters writes a value back and reports
 * whether the setting now holds it. Both Dispose paths free the native struct through AModbusDll.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Diagnostics;
using System.Globalization;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;
using Studio.Data.Driver.Modbus;

namespace Studio.Data.Driver.File.Modbus
{
    #region AModbusSetting class
    [Serializable()]
    public partial class AModbusSetting : ASettingElement
    #region AModbusSetting class - implementation of interfaces
        #region AModbusSetting class - implementation of interface ISetting
         , Studio.Data.Driver.ISetting
        #endregion
        #region AModbusSetting class - implementation of interface IExportableSetting
         , Studio.Data.Model.Settings.IExportableSetting
        #endregion
        #region AModbusSetting class - implementation of interface IImportableSetting
         , Studio.Data.Model.Settings.IImportableSetting
        #endregion
    #endregion
    {

        #region AModbusSetting class - Member attributes()
        /// <summary>
        /// When true, Type, Unit and GetActualValueAfterExtract skip the GetActualValue refresh and
        /// use the struct exactly as it stands.
        /// </summary>
        protected bool usingRawCellAddress ;
        /// <summary>
        /// Native struct that holds the cell's type and unit. While it is null, Type returns
        /// eInvalidType and Unit returns an empty string. DisposeUnmanagedResources frees it.
        /// </summary>
        unsafe ModbusMenuCellValue* m_pCellValue ;
        /// <summary>
        /// FileId and SettingId together identify the setting to the force-exchange set and reset
        /// calls.
        /// </summary>
        int m_FileId ;
        int m_SettingId ;
        string m_OriginalValue ;
        int m_idxCurrentBit ;
        /// <summary>
        /// This is the baseline for Modified, captured by ResetInitialValue. It must be set before
        /// Modified is read, because Equals is called on it.
        /// </summary>
        string m_InitialValue ;
        #endregion
        #region AModbusSetting class - Protected, Private methods()
        /// <summary>
        /// The monitor section belongs to the static AModbusMonitor, so it is shared by all
        /// settings. Each enter must be matched by an exit, as the try/finally blocks in Unit and
        /// ForceExchangeSetup do.
        /// </summary>
        protected void EnterMonitorSection()
        {
            AModbusMonitor.EnterMonitorSection();
        }


        protected void ExitMonitorSection()
        {
            AModbusMonitor.ExitMonitorSection();
        }
        #endregion
        #region AModbusSetting class - Protected members methods()
        [HandleProcessCorruptedStateExceptions]
        protected override void Dispose([MarshalAs( UnmanagedType.U1 )] bool A_0)
        {
            // The true path goes through DisposeManagedResources, which only calls
            // DisposeUnmanagedResources, so both paths free the native struct. The finally blocks
            // make base.Dispose run even if that release throws.
            if (A_0)
            {
                try
                {
                    this.DisposeManagedResources();
                }
                finally
                {
                    base.Dispose(A_0);
                } // End - finally
            } // End - if (A_0)
            else
            {
                try
                {
                    this.DisposeUnmanagedResources();
                } // End - try
                finally
                {
                    base.Dispose(false);
                } // End - finally
            } // End - else
        }
        #endregion
        #region AModbusSetting class - Private helper methods()

        private void DisposeManagedResources()
        {
            this.DisposeUnmanagedResources();
        }
        
        private unsafe void DisposeUnmanagedResources()
        {
            DateTime time ;
            Debug.Write( DateTime.Now.ToLongTimeString() );
		    Debug.WriteLine( " " + "Studio::Data::Driver::File::Modbus::" + "AModbusSetting::" + "!AModbusSetting" + "()..." );
		    Debug.Indent();
		    // An exception from the native destroy call is logged and swallowed, so disposal
		    // carries on to base.Dispose.
		    if( null != m_pCellValue )
		    {
			    try
			    { // Start - try
				    AModbusDll.ModbusMenuCellDestroyValueStruct( m_pCellValue );
			    } // End - try
			    catch( Exception e )
			    { // Start - catch() block
				    Debug.WriteLine( "Studio::Data::Driver::File::Modbus::" + "AModbusSetting::" + "!AModbusSetting" + "(): " + e.Message );
			    } // End - catch() block
		    } // End - if( null != m_pCellValue )
		    else
		    { // Start - else block
			    Debug.WriteLine( "Studio::Data::Driver::File::Modbus::" + "AModbusSetting::" + "!AModbusSetting" + "(): " + "m_pCellValue is released already." );
		    } // End - else block
		    Debug.Unindent();
		    time = DateTime.Now;
            Debug.Write(time.ToLongTimeString());
		    Debug.WriteLine( " " + "Studio::Data::Driver::File::Modbus::" + "AModbusSetting::" + "!AModbusSetting" + "() end.");
		    Debug.Flush();
        }
        #endregion

        #region AModbusSetting class - Property Methods from interface ISetting
        public virtual unsafe Driver.ISetting.tagDataType Type
        {
				get
				{
					// With no native struct, no library call is made and the type is reported as
					// invalid.
					if( null == m_pCellValue )
					{
						Debug.WriteLine( "Studio::Data::Driver::File::Modbus::" + "AModbusSetting::" + "Type" + "::get(): " + "m_pCellValue member is NULL. Returning ISetting::tagDataType::eInvalidType..." );
						return( Driver.ISetting.tagDataType.eInvalidType );
					}

					if( false == usingRawCellAddress )
					{
						// A zero type means the struct has not been filled yet. A nonzero result
						// from GetActualValue makes the getter report eInvalidType instead of a
						// stale type.
						if( IsModified || 0 == m_pCellValue[0].Type )
						{
							int ret;
							ret = GetActualValue();
							if( 0 != ret )
							{
								return( Driver.ISetting.tagDataType.eInvalidType );
							}
						}
					}
					
					int tmpNumber = m_pCellValue[0].Type ;

					Debug.WriteLine( "Studio::Data::Driver::File::Modbus::" + "AModbusSetting::" + "Type" + "::get(): " + "Data type: [" + tmpNumber.ToString() + "];" );

					// Maps the native MenuCellType value to the driver's data type. Any value
					// outside the seven listed kinds becomes eInvalidType.
					switch( m_pCellValue[0].Type )
					{
					case (int)AModbusDll.MenuCellType.eMenuCellType_ASCII:
						return( Driver.ISetting.tagDataType.eASCII );
					case (int)AModbusDll.MenuCellType.eMenuCellType_Binary:
						return( Driver.ISetting.tagDataType.eBinary );
					case (int)AModbusDll.MenuCellType.eMenuCellType_Float:
						return( Driver.ISetting.tagDataType.eFloat );
					case (int)AModbusDll.MenuCellType.eMenuCellType_FloatWithSetting:
						return( Driver.ISetting.tagDataType.eFloatWithSetting );
					case (int)AModbusDll.MenuCellType.eMenuCellType_Hex:
						return( Driver.ISetting.tagDataType.eHex );
					case (int)AModbusDll.MenuCellType.eMenuCellType_Int:
						return( Driver.ISetting.tagDataType.eInt );
					case (int)AModbusDll.MenuCellType.eMenuCellType_IPaddress:
						return( Driver.ISetting.tagDataType.eIPAddress );
					default:
						Debug.WriteLine( "Studio::Data::Driver::File::Modbus::" + "AModbusSetting::" + "Type" + "::get(): " + "This is unsupported type of data." );
						return( Driver.ISetting.tagDataType.eInvalidType );
					} // End - switch
				} // End - get()
        }
        
        public virtual string InitialValue
        {
            get { return m_InitialValue; }                 
        }
        
              public virtual void ResetInitialValue()
        {
             // Takes the current Value as the new baseline, so Modified reads false until Value
             // changes again.
             m_InitialValue = this.Value;
        }
        
        public virtual string ValuePresentation
        {
				get 
				{
					// The presented value is Value itself, with no formatting.
					return( Value );
				}
        }
        
        public string OriginalValue
        {
				get 
				{
					return( m_OriginalValue );
				}

				set 
				{
					m_OriginalValue = value;
				}
        }
        #endregion
        
        #region AModbusSetting class - Property Methods from interface IExportableSetting
        /// <summary>
        /// The common fields are filled first, and Column always equals Row. The switch reads Type
        /// once. For eInvalidType no case matches, so the type-specific fields keep their defaults.
        /// </summary>
        public virtual Model.Settings.ExportableParameters ExportParameters()
        {
             Model.Settings.ExportableParameters exportableParameters = new Model.Settings.ExportableParameters();
				
				exportableParameters.Name = this.Name.Trim();
				exportableParameters.Row = this.Row;
				exportableParameters.Column = this.Column;
				exportableParameters.IsReadonly = !this.Editable;
				exportableParameters.IsHidden = !this.Visible;
				exportableParameters.Description = this.Description;
				exportableParameters.Attributes = this.ExportAttributes;
				
				switch( this.Type )
				{
				case Driver.ISetting.tagDataType.eASCII:
					exportableParameters.Type = Model.Settings.SettingType.eTextType;
					// Text settings have no range, so Min, Max and Step are exported as "0".
					exportableParameters.Value = this.Value.Trim();
					exportableParameters.Unit = this.Unit.Trim();
					exportableParameters.Min = "0";
					exportableParameters.Max = "0";
					exportableParameters.Step = "0";
					break;
				case Driver.ISetting.tagDataType.eFloat:
				case Driver.ISetting.tagDataType.eInt:
					exportableParameters.Type = Model.Settings.SettingType.eNumberType;
					exportableParameters.Min = this.MinValue.Trim();
					exportableParameters.Max = this.MaxValue.Trim();
					exportableParameters.Step = this.StepSize.Trim();
					
					String tmpValue38 = this.Value ;
					String strUnit38 = this.Unit ;
					// Removes the unit text from the value. For example, Value "12.5 A" with Unit
					// "A" exports as Value "12.5" and Unit "A".
					SeparateValueAndNonValue( ref tmpValue38, ref strUnit38 );
					exportableParameters.Value = tmpValue38.Trim();
					exportableParameters.Unit = strUnit38.Trim();
					break;
				// Hex and float-with-setting cells are exported as indexed types, splitting value
				// and unit the same way as numbers.
				case Driver.ISetting.tagDataType.eFloatWithSetting:
				case Driver.ISetting.tagDataType.eHex:
					exportableParameters.Type = Model.Settings.SettingType.eIndexedType;
					exportableParameters.Min = this.MinValue.Trim();
					exportableParameters.Max = this.MaxValue.Trim();
					exportableParameters.Step = this.StepSize.Trim();
					
					String tmpValue39 = this.Value ;
					String strUnit39 = this.Unit ;
					SeparateValueAndNonValue( ref tmpValue39, ref strUnit39 );
					
					exportableParameters.Value = tmpValue39.Trim();
					exportableParameters.Unit = strUnit39.Trim();
					break;
				case Driver.ISetting.tagDataType.eBinary:
					// Format Binary setting value to Compatible Exchange Structure
					{
						
							// Type
                            exportableParameters.Type = Model.Settings.SettingType.eBitType;
								
							// Value
							String strValue = this.Value;
							// Unit
							exportableParameters.Value = strValue.Trim();
							exportableParameters.Unit = this.Unit.Trim();
							
							// Step
							exportableParameters.Step = this.StepSize.Trim();
							
							// Min
							String strMin = this.MinValue;
				            // Reformats Min as a bit string at least as wide as the exported
				            // value. For example, a value of "00000101" (8 characters) and a
				            // MinValue of "0" give Min "00000000". A Min that does not parse as a
				            // decimal number throws out of ExportParameters.
				            this.FormatBinaryValue( ref strMin, exportableParameters.Value.Length );
				            exportableParameters.Min = strMin.Trim();
				            
				            // Indexed List
							ReadOnlyCollection<String> indexedList = null;
							// Max
							if( null == this.IndexStrings )
				            {
				                exportableParameters.Max = this.MaxValue.Trim();
				            } // End - if
				            else
				            {
				                indexedList = new ReadOnlyCollection<String>( this.IndexStrings );
                                exportableParameters.Max = Convert.ToString( indexedList.Count ).Trim();
				            } // End - else

							// Add Value Items ( for set [1]s )
							String strValueToExchange = strValue ;
							int nBitPosition ;
                           
							// Scans the value from its rightmost character, and each '1' adds a
							// ValueItem numbered from the right. For example, "0101" adds items 0
							// and 2.
							for( nBitPosition =  strValueToExchange.Length - 1 ; 0 <= nBitPosition ; nBitPosition-- )
							{
								// If bit is set
								if( '1' == strValueToExchange[ nBitPosition ] )
								{
									Model.Settings.ValueItem valueItem ;
									
									// Add to exportable parameters
									valueItem = new Model.Settings.ValueItem( strValueToExchange.Length - nBitPosition - 1 );
									exportableParameters.ValueItems.Add( valueItem );
									valueItem = null ;
								}
							}

							// if Type == IndexedBit, add Indexed Items
							if( null != indexedList )
							{
								// Every index string becomes an Item. One equal to the whole value
								// (a culture-sensitive, case-sensitive compare) also adds a
								// ValueItem holding its list index, next to the bit-position items
								// added above.
								for( nBitPosition = 0 ; nBitPosition < indexedList.Count ; nBitPosition++ )
								{
									// Compare string on value with each string in indexedList
									if( 0 == String.Compare( strValueToExchange, indexedList[ nBitPosition ] ) )
									{
										// Add to exportable parameters
										exportableParameters.ValueItems.Add( new Model.Settings.ValueItem( nBitPosition ) );
										exportableParameters.Value = strValueToExchange.Trim();
									} // End - if (  0 == String.Compare( strValueToExchange, indexedList[ nBitPosition ] ) )
									
									// Add Item to exportableParameters
									exportableParameters.Items.Add( new Model.Settings.Item( nBitPosition, indexedList[ nBitPosition ].Trim() ) );
								} // End - for()
							}
                           break;
									} // End - {{new code for setting type:   Bit}}
				// IP addresses always get Min "0" and Step "1". Max and Items are set only when
				// index strings exist, and Max is the last index: four strings give Max "3".
				case Driver.ISetting.tagDataType.eIPAddress:
						// Type
                     exportableParameters.Type = Model.Settings.SettingType.eIPAddressType;
            
						// Step
						exportableParameters.Min = "0";
						exportableParameters.Step = "1";
						
						if( null != IndexStrings )
                     {
							String strValue = this.Value ;
							
							ReadOnlyCollection<String> indexedList = new ReadOnlyCollection<String>( this.IndexStrings );
							int nBitPosition ;
						
							for( nBitPosition = 0 ; nBitPosition < indexedList.Count ; nBitPosition++ )
							{
								// Compare string on value with each string in indexedList
								if( 0 == String.Compare( strValue, indexedList[ nBitPosition ] ) )
								{
									// Add to exportable parameters
									exportableParameters.ValueItems.Add( new Model.Settings.ValueItem( nBitPosition ) );
									exportableParameters.Value = strValue.Trim();
								} // End - if (  0 == String.Compare( strValue, indexedList[ nBitPosition ] ) )
								
								// Add Item to exportableParameters
								exportableParameters.Items.Add( new Model.Settings.Item( nBitPosition, indexedList[ nBitPosition ].Trim() ) );
							} // End - for()

							// Max
							exportableParameters.Max = ( indexedList.Count - 1 ).ToString( );
						} // End - if( null != IndexStrings)
						break;
					} // End - switch( this.Type )

	            return( exportableParameters );
        }

        /// <summary>
        /// Uses the same type mapping as ExportParameters. Reading Type here can call
        /// GetActualValue again.
        /// </summary>
        public virtual Model.Settings.SettingType ExportType
        {
				 get 
				 {
						switch( this.Type )
						{
						case Driver.ISetting.tagDataType.eASCII:
							return( Model.Settings.SettingType.eTextType );
						case Driver.ISetting.tagDataType.eFloat:
						case Driver.ISetting.tagDataType.eInt:
							return( Model.Settings.SettingType.eNumberType );
						case Driver.ISetting.tagDataType.eFloatWithSetting:
						case Driver.ISetting.tagDataType.eHex:
							return( Model.Settings.SettingType.eIndexedType );
						case Driver.ISetting.tagDataType.eBinary:
							return( Model.Settings.SettingType.eBitType ) ;
						case Driver.ISetting.tagDataType.eIPAddress:
							return( Model.Settings.SettingType.eIPAddressType ) ;
						default:
							return( Model.Settings.SettingType.eInvalidType );
				      }
				 }
        }
        [return: MarshalAs( UnmanagedType.U1 )]
        public virtual bool ImportParameters( Model.Settings.ImportableParameters importableParameters )
        {
            // A setting that is not importable is left unchanged and reported as imported
            // successfully.
            if( false == this.Importable )
            {
                return( true );
            } // End - less ASetting impl
            
            
            switch( importableParameters.Type )
	        {
            case Model.Settings.SettingType.eIndexedType:
	        case Model.Settings.SettingType.eTextType:
	        case Model.Settings.SettingType.eBitType:
		        // After assigning, the trimmed Value is compared with the trimmed input, so the
		        // result is false if the setter altered or refused the value.
		        this.Value = importableParameters.Value ;
                return( this.Value.Trim().Equals( importableParameters.Value.Trim() ) );

            case Model.Settings.SettingType.eNumberType:

				// Numbers are compared as floats parsed with '.' as the decimal separator, so
				// "1.50" and "1.5" count as equal. Text that is not numeric throws FormatException
				// out of this method.
				this.Value = importableParameters.Value ;
				NumberFormatInfo nfi = new NumberFormatInfo();
                nfi.NumberDecimalSeparator = ".";
				float ff = Convert.ToSingle( this.Value, nfi );
				float ff2 = Convert.ToSingle( importableParameters.Value, nfi );
				return( ff == ff2 ? true : false ) ;

	        // Date/time and list types break out of the switch and are reported as not imported.
	        case Model.Settings.SettingType.eDateTimeType:

            case Model.Settings.SettingType.eListType:

	            break ;
	        case Model.Settings.SettingType.eIPAddressType:
	        
	            // Exchange here to remove Value and Indexed differentiation
	            ReadOnlyCollection<String> indexedList = ( null != this.IndexStrings ) ? new ReadOnlyCollection<String>( this.IndexStrings ) : null;
	            int i ;
	            for( i = 0 ; null != indexedList && i < indexedList.Count ; i++ )
	            {
		            if( indexedList[ i ].Trim().Equals( importableParameters.Value.Trim() ) )
		            {
		                this.Value = Convert.ToString( i );
		                break ;
		            } // End - if
	            } // End - for()
                return( this.Value.Trim().Equals( importableParameters.Value.Trim() ) );

	        default: 
	            break ;
	        } // End - switch( importableParameters.Type )
            
            return( false );
        }        // End - ImportParameters
        #endregion
        
        #region AModbusSetting class - Property Methods from interface IImportableSetting
        public virtual bool EnabledFPC
        {
				[return: MarshalAs( UnmanagedType.U1 )]
				get 
				{
					// FPC is reported as enabled for every Modbus setting.
					return( true );
				}
        }
        
        public virtual bool Modified
        {
				[return: MarshalAs( UnmanagedType.U1 )]
				get 
				{
					// Modified is true whenever the current Value differs from the captured
					// initial value under ordinal string equality.
					return( m_InitialValue.Equals( Value ) ? false : true );
				}
        }

        public virtual unsafe string Unit
        {
				get 
				{
					DateTime time ;
					if( null == m_pCellValue )
					{
						Debug.WriteLine( "Studio::Data::Driver::File::Modbus::" + "AModbusSetting::" + "Unit" + "::get(): " + "m_pCellValue member is NULL. Returning empty string..." );
						return( String.Empty );
					}
					try
					{ // Start - try
						// The refresh runs inside the shared monitor section. The finally block
						// releases it even on the early return when GetActualValue fails.
						EnterMonitorSection();

						Debug.Write(DateTime.Now.ToLongTimeString());
						Debug.WriteLine(" " + "Studio::Data::Driver::File::Modbus::" + "AModbusSetting::" + "Unit" + "::get()...");
						Debug.Indent();
						int ret;
						ret = 0;
						if( false == usingRawCellAddress )
						{
							if( IsModified || 0 == m_pCellValue[0].Type )
							{
								ret = GetActualValue();
								if( 0 != ret )
								{
									Debug.Unindent();
									time = DateTime.Now;
                                    Debug.Write(time.ToLongTimeString());
									Debug.WriteLine(" " + "Studio::Data::Driver::File::Modbus::" + "AModbusSetting::" + "Unit" + "::get" + "() end.");
									Debug.Flush();
									return( String.Empty );
								}
							}
						}
					} // End - try
					finally
					{ // Start - finally
						ExitMonitorSection();
					} // End - finally
					Debug.Unindent();
					time = DateTime.Now;
                    Debug.Write(time.ToLongTimeString());
					Debug.WriteLine(" " + "Studio::Data::Driver::File::Modbus::" + "AModbusSetting::" + "Unit" + "::get" + "() end.");
					Debug.Flush();
					// The unit text is read from the native struct after the monitor section has
					// been left, so this read is not covered by it.
					return( new String( m_pCellValue[0].pstrUnit )  );
				} // End - get()
        } // End - Unit property () 

        public override bool IsGroup
        {
				[return: MarshalAs( UnmanagedType.U1 )]
				get 
				{
					return( false );
				}
        }
        
        public virtual int Column
        {
				get 
				{
					// Column returns Row, so exports carry the same number in both fields.
					return( this.Row );
				}
        } // End - Column property () 
        
        public int SettingId
        {
				get 
				{
					return( m_SettingId );
				}
        }
        
        public int FileId
        {
				get 
				{
					return( m_FileId );
				}
        }
        public bool ForceExchange
        {
				[param: MarshalAs( UnmanagedType.U1 )]
				set 
				{
					// ForceExchange has no getter. Assigning it calls the native set or reset at
					// once.
					this.ForceExchangeSetup( value );
				} // End - set
        } // End - bool ForceExchange
        #endregion
        #region AModbusSetting class - Public methods
        /// <summary>
        /// With raw addressing, 0 is returned without reading from the library. Otherwise the
        /// caller gets GetActualValue's result code.
        /// </summary>
        public int GetActualValueAfterExtract()
        {
            int retvalue ;
		    if( false == usingRawCellAddress )
		    {
			    retvalue = GetActualValue();
			    return( retvalue );
		    } // End - if( false == usingRawCellAddress )
		    return( 0 );
        } // End - GetActualValueAfterExtract()

        public void UpdateLibraryObject()
        {
		    // The value is pushed only when m_bModified is set. A nonzero result from
		    // SetActualValue is only logged, and the caller is not told.
		    if( m_bModified && ( 0 != SetActualValue() ) )
		    {
			    Debug.WriteLine( "Studio::Data::Driver::File::Modbus::" + "AModbusSetting::" + "UpdateLibraryObject" + "(): " + "Error ocurred while setting modified value to the library." );
		    }
        }
        
        public virtual ReadOnlyCollection<Studio.Data.Driver.ISetting> DependentSettings
        {
				get 
				{
					// The list is built empty on every read, so no dependents are ever reported.
					List<Studio.Data.Driver.ISetting> dependentSettings = new List<Studio.Data.Driver.ISetting>();

					return( new ReadOnlyCollection<Studio.Data.Driver.ISetting>( dependentSettings ) );
				}
        }
        
        public virtual String DefaultValue
        {
	        get
	        { // Start - get{} part
		        return( String.Empty );
		        // Must Be Empty To Pass The 'Lost Modifications' Test When Calling Service Criteria Refresh
	        } // End - get{} part

	        // Assigned values are discarded.
	        set
	        { // Start - set{} part
	        } // End - set{} part
        }
        #endregion
        #region AModbusSetting class - Private methods
        /// <summary>
        /// Runs the native force-exchange set (true) or reset (false) for this FileId and SettingId
        /// inside the monitor section. Only a result of 0 returns quietly. Any other result,
        /// including 1, reaches the generic failure message at the end.
        /// </summary>
        void ForceExchangeSetup( [MarshalAs( UnmanagedType.U1 )] bool value )
        {
		    try
		    { // Start - try
			    EnterMonitorSection();

				int nResult = 0 ;
				if( true == value ) // Start - force setting
				{
					// Presetting -1 makes an exception thrown by the native call count as a
					// failure with an error code.
					nResult = -1 ;
					try
					{
						nResult = AModbusDll.ModbusSetting_ForceExchange_Set( this.FileId, this.SettingId ) ;
					} // End - try
					catch( Exception e )
					{
						Debug.WriteLine( "Studio::Data::Driver::File::Modbus::" + "AModbusSetting::" + "ForceExchangeSetup" + "(): " + e.Message );
					} // End - catch
					if( 0 == nResult )
					{ // Force setting operation successful
						return ;
					} // End - if
					else
					if( 1 != nResult )
					{ // Force setting failed ( other return value then 1 )
						Int32 nErrorCode = nResult ;
						Debug.WriteLine( "Studio::Data::Driver::File::Modbus::" + "AModbusSetting::" + "ForceExchangeSetup" + "(): " + "AModbusDll::" + "ModbusSetting_ForceExchange_Set( this->FileId, this->SettingId )" + " failed [" + nErrorCode.ToString() + "]." );
					} // End - else[if()]
				} // End - if( true == value )
				else
				if( false == value ) // Else - release setting
				{
					nResult = -1 ;
					
					try
					{
						nResult = AModbusDll.ModbusSetting_ForceExchange_Reset( this.FileId, this.SettingId ) ;
					} // End - try
					catch( Exception e )
					{
						Debug.WriteLine( "Studio::Data::Driver::File::Modbus::" + "AModbusSetting::" + "ForceExchangeSetup" + "(): " + e.Message );
					} // End - catch
					if( 0 == nResult )
					{ // Release setting operation successful
						return ;
					} // End - if
					else
					if( 1 != nResult )
					{ // Release setting failed ( other return value then 1 )
						Int32 nErrorCode = nResult ;
						Debug.WriteLine( "Studio::Data::Driver::File::Modbus::" + "AModbusSetting::" + "ForceExchangeSetup" + "(): " + "AModbusDll::" + "ModbusSetting_ForceExchange_Reset( this->FileId, this->SettingId )" + " failed [" + nErrorCode.ToString() + "]." );
					} // End - else[if()]
				} // End - else[if( true == value )]
				Debug.WriteLine( "Studio::Data::Driver::File::Modbus::" + "AModbusSetting::" + "ForceExchangeSetup" + "(): " + "ModbusSetting_ForceExchange_Set() or ModbusSetting_ForceExchange_Reset() operation failed." );
		    } // End - try
		    finally
		    { // Start - finally
			    ExitMonitorSection();
		    } // End - finally
        } // End - void ForceExchangeSetup()
        
        /// <summary>
        /// Parses strValue as a decimal unsigned number. Parse and overflow errors are logged and
        /// rethrown. If the number does not fit in nBits, the width restarts at 1 and doubles until
        /// it fits or reaches 32. For example, 300 with nBits 8 tries 2, 4, 8 and then 16, and 16
        /// fits because 65535 ≥ 300.
        /// </summary>
        void FormatBinaryValue( ref String strValue , int nBits )
        {
            strValue = strValue.Trim() ;
		    uint uiValue = 0 ;
		    try
		    {
			    uiValue = Convert.ToUInt32( strValue );
		    } // End - try
		    catch( System.FormatException )
		    {
			    Debug.WriteLine( " * MODBUSSETTINGS ERROR : Format Exception" );
			    throw;
		    } // End - catch( System.FormatException )
		    catch( OverflowException )
		    {
			    Debug.WriteLine( " * MODBUSSETTINGS ERROR : Overflow Exception" );
			    throw;
		    } // End - catch( OverflowException )

		    if( ( ( 1 << nBits ) - 1 ) < uiValue && nBits < 32 )
		    {
			    nBits = 1 ; // Display least significant bit aswell
			    do
			    { // Start - do()
				    nBits *= 2 ;
			    } while( ( ( ( 1 << nBits ) - 1 ) < uiValue ) && ( nBits < 32 ) ) ; // End - do()
		    } // End - if( ( ( ( 1 << nBits ) - 1 ) < uiValue ) && ( nBits < 32 ) )
		    
			int iBit ;
    		char[] Bits = new Char[ nBits ] ;
			// Fills the string from the right with the least significant bit first, so 5 over 8
			// bits becomes "00000101". OR-ing bit 0 or 1 with '0' gives the characters '0' or '1'.
			for( iBit = ( nBits - 1 ) ; 0 <= iBit ; iBit-- )
			{ // Start - for()
				sbyte bit ;
				bit = ( sbyte )( ( uiValue & 1 ) | '0' ) ; // '0' and '1' characters require one byte - sbyte on 32 bit C++ platform
			    Bits[ iBit ] = ( Char )bit ;
    			uiValue >>= 1 ;
			} // End - for()
			strValue = new String( Bits );
        }
        
        /// <summary>
        /// Does nothing when the unit is null or empty. Otherwise it removes every occurrence of
        /// the trimmed unit from the value and trims the result, so "10 V" with "V" becomes "10".
        /// </summary>
        void SeparateValueAndNonValue( ref String sValue, ref String sNonValue )
        {
        		if( null != sNonValue &&  String.Empty != sNonValue )
			{
				sNonValue = sNonValue.Trim() ;
				sValue = ( sValue.Replace( sNonValue, String.Empty ) ).Trim();
			}
        }

        #endregion
        #region AModbusSetting class - Destructor()
        #endregion
    }//End of AModbusSetting class
    #endregion

}//End of namespace
