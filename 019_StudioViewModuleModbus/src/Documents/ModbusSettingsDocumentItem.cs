using Studio.Data.Driver;
using Studio.Data.Driver.File.Modbus;
using Studio.View.Module.Document;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using Melrovex.Globalization;

namespace Studio.View.Module.Modbus.Documents
{
	/// <summary>
	/// Settings tree item for Modbus. It tracks whether a setting can be set and shows binary
	/// values as the labels of their set bits.
	/// </summary>
	public class ModbusSettingsDocumentItem : SettingsDocumentItem
	{
		protected bool								mIsSetable;
		/// <summary>
		/// Construction
		/// </summary>
		/// <param name="parent">Noeud parent dans la hi√©rarchie</param>
		/// <param name="setting">Valeur du data correspondant a partir du fichier Setting/Settings</param>
		/// <param name="addressFormatter">object de formatage des adresses pour ce noeud</param>
		public ModbusSettingsDocumentItem(SettingsDocumentBaseItem parent, ISetting setting, ICellAddressFormatter addressFormatter)
			: base(parent, setting, addressFormatter)
		{
		}
		#region Overloaded methods -----------------------------------------
		/// <summary>
		/// M√©thode appel√©e pour lire les valeurs du data
		/// C√©t√© appel√© dans le constructeur pour √©viter la recopie
		/// des mise a jour de valeur sur plusieurs endroit du code
		/// </summary>
		protected override void ReadItemValues()
		{
			// Appel a la clase de base
			base.ReadItemValues();
			// R√©cup√©ration de la valeur concernant le setable
			AModbusSetting setting = Data as AModbusSetting;
			// The Editable flag is read only for AModbusSetting data. Otherwise it keeps its
			// earlier value, which is false by default.
			if (setting != null)
				mIsSetable = setting.Editable;
			// modifier la facon d'afficher les valeur binaire dont l'afficage devrait etre a bit
			TranslateBinaryBitsToText();
		}

		public override void UpdateValues()
		{
			// cette function base doit etre appele en premier sinon on perd la notion le nom de setting type
			base.UpdateValues();  
			// modifier la facon d'afficher les valeur binaire dont l'afficage devrait etre a bit
			TranslateBinaryBitsToText();
		}


		/// <summary>
		/// Indexeur de l'icone associ√©e √† l'item
		/// </summary>
		public override int IconIdx
		{
			get
			{
				// Appel a la classe de base
				int ret = base.IconIdx;
				// Verification de l'√©l√©ment data
				if (Data != null)
				{
					// Ajustement de l'icone
					if (!mIsEnabled && mIsSetable)
					{
						// Settable but disabled items get icon 8 when modified and 7 when not.
						ret = IsModified ? 8 : 7;
					}
				}
				// Retour 
				return ret;
			}
		}
		/// <summary>
		/// Indique si le setting doit etre censuree
		/// </summary>
		public override bool IsEditable
		{
			get
			{
				// A setting counts as editable if it is settable or enabled.
				return mIsSetable || mIsEnabled;
			}
		}
		#endregion
	
		void TranslateBinaryBitsToText()
		{
			ISetting setting = Data as ISetting;
			if (setting == null || setting.IndexStrings == null || setting.Value == null)
				return; 
            // show the string only for type binaire
			if (setting.Type == ISetting.tagDataType.STL2_TYPE_BITSETRANGE || setting.Type == ISetting.tagDataType.STL2_TYPE_BIN)
			{
				// take all Dictionary (int Id, string value)
				if (ContainsOnlyEmptyStrings(setting.IndexStrings))
				{
					Value = setting.ValuePresentation;
					return;
				}
				// The labels are right-aligned to the value's width: label i names the character
				// at Length-1-i. For example, with value "0101" and labels {"A","B"}, "A" is at
				// index 3 and "B" at index 2.
				IList<string> indexStringsList = PrepareIndexStrings( setting.IndexStrings, setting.Value.Length );
				// get the index where it's to begin
				int	firstNonEmptyStringIdx = FindFirstNonEmptyString( indexStringsList );
				if (firstNonEmptyStringIdx < 0)
				{
					Value = setting.ValuePresentation;
					return;
				}
				// find the last set bit of the binary value, starting from the most right
				int lastIdxOfBitfield = setting.Value.LastIndexOf('1', setting.Value.Length-1, setting.Value.Length - firstNonEmptyStringIdx );
				if (lastIdxOfBitfield < 0)
				{
					Value = LanguageResources.GetString("No");
				}
				else
				{
					Value = "";
					String tmpVal = setting.Value;
					// Only the highest labelled set bit is shown. If more remain, "    -->" is
					// appended and the loop stops. With "0101" and labels {"A","B"}, the result is
					// "A    -->" only when the label at index 1 is filled; otherwise it is "A".
					while (lastIdxOfBitfield >= firstNonEmptyStringIdx)
					{
						if ( String.IsNullOrEmpty( Value.Trim() ) == false )
                        {
							Value += "    -->";
							break;
                        }
						Value += indexStringsList[lastIdxOfBitfield];
						tmpVal = tmpVal.Substring( 0, lastIdxOfBitfield );
						lastIdxOfBitfield = tmpVal.LastIndexOf('1', tmpVal.Length-1, tmpVal.Length - firstNonEmptyStringIdx );
					}
				}
			}
		}

		#region HelperFunction
		bool ContainsOnlyEmptyStrings( ReadOnlyCollection<string> inputCollection )
		{
			foreach (String key in inputCollection)
			{
				if ( !key.Equals( string.Empty ) )
				{
					return false;
				}
			}
			return true;
		}
		/// <param name="srcList"></param>
		/// <returns> -1 -> no nonempty string in srcList </returns>
		int FindFirstNonEmptyString( IList<string> srcList )
		{
			int idx = 0;
			foreach (String key in srcList )
			{
				if ( !key.Equals( string.Empty ) )
				{
					return idx;
				}
				++idx;
			}
			return -1;
		}

		/// <summary>
		/// Returns desiredLen empty strings, with srcList written in reverse from the end. Extra
		/// source entries beyond desiredLen are dropped.
		/// </summary>
		IList<string> PrepareIndexStrings(IList<string> srcList, int desiredLen)
		{
			IList<string> resultList = new List<string>();
			if (desiredLen <= 0)
				return resultList;
			// fill up the list at the end!!
			for (int i = 0; i < desiredLen; ++i)
				resultList.Add(string.Empty);
			if (srcList == null || srcList.Count == 0)
				return resultList;
			// replace with the values provide by th Setting
			for (int i = 0; i < srcList.Count && i < resultList.Count; ++i)
				resultList[resultList.Count - 1 - i] = srcList[i];
			return resultList;
		}
		#endregion
	}
}
