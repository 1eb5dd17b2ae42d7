/*
 * Builds the IEC 103 side of a document comparison. FillCollection walks a settings tree
 * recursively and stores each setting, with its position, group name, flags, type and description,
 * together with the value list that CreateValuesList builds for it. In that value list the
 * formatted current value comes first, followed by the alternative values the setting carries.
 * ReadDocument loads the file to compare, preferring a binary data file from the proxy's data file
 * folder and otherwise reading the file on its own.
 */
using System;
using System.Collections.Generic;
using Studio.Data.Driver;
using Studio.Data.Driver.File;
using Studio.Data.Library;
using Studio.Infrastructure;
using Studio.Settings;
using Studio.View.Module.Document;
using Studio.View.Module.Documents.SettingsDocumentFormatters;
using IEC103DotNetDriver.File.Iec103;


namespace Studio.View.Module.IEC103.Documents.Compare
{
	public class IEC103CompareDocumentPresenter : DocumentComparePresenter
	{
		public IEC103CompareDocumentPresenter(IDocumentCompareView view)
			: base(view)
		{
		}


		protected override void FillCollection(CompareInfoCollection.Side option, ISettingsCollection collection)
		{
			String unconverted = String.Empty;
			String converted = String.Empty;


			for (int i = 0; i < collection.Count; i++)
			{
				ISettingElement element = collection.GetChild(i);

				if (element is ISetting)
				{
					ISetting setting = element as ISetting;

					if (setting != null)
					{
						List<String> valueString = CreateValuesList(setting);
						// The group stored is collection.Name, the collection that directly holds
						// the setting, so settings in nested groups are filed under their own
						// group's name.
						mCollection.SetItem(option, setting.Column, setting.Row, collection.Name, setting.Name, valueString, setting.Visible, setting.Enabled, setting.EnabledFPC, setting.Type.ToString(), setting.Description);
					}
				}
				else if (element is ISettingsCollection)
				{
					// A collection whose parent has no parent sits directly below the top level;
					// it is entered only when its GenericId is 1, and the continue keeps it from
					// reaching the unconditional recursion below.
					if (element.Parent != null)
					{
						if (element.Parent.Parent == null)
						{
							if (element.GenericId == 1)
							{
								FillCollection(option, element as ISettingsCollection);
							}
							continue;
						}
					}

					// Collections with no parent, or deeper than one level below the top, are
					// always descended into.
					FillCollection(option, element as ISettingsCollection);
				}
			}
		}

		/// <summary>
		/// Returns null for a null setting and otherwise a list that is never empty.
		/// </summary>
		protected override List<String> CreateValuesList(ISetting setting)
		{
			if (setting == null)
				return null;
			var formatter = new IEC103SettingsDocumentFormatter();
			
			bool listCreated = false;
			  
			List<String> elements = new List<string>();

			if (setting is AIec103Setting)
			{
				AIec103Setting iecSetting = setting as AIec103Setting;
				// With logic items, the first entry is the formatter's cell value, followed by one
				// entry per item. So two items give three entries. The first item shows its
				// operator only when it is EQAL, while every later item always shows its operator.
				if (iecSetting.ValueByLogicItemList.Count > 0)
				{
					listCreated = true;
					Boolean first = true;
					for (int i = 0; i < iecSetting.ValueByLogicItemList.Count; i++)
					{
						if (first)
						{
							elements.Add(formatter.FormatCellValue(setting));
							first = false;
							if (iecSetting.ValueByLogicItemList[i].Operator == LogicOperators.EQAL)
								elements.Add(FormatValue(iecSetting.ValueByLogicItemList[i].ToStringWithOperatorAndClass, setting.Unit));
							else
								elements.Add(FormatValue(iecSetting.ValueByLogicItemList[i].ToStringWithClass, setting.Unit));
						}
						else
						{
							elements.Add(FormatValue(iecSetting.ValueByLogicItemList[i].ToStringWithOperatorAndClass, setting.Unit));
							
						}
					}
				}
				else
				{
					// Without logic items, a list is built only when there are more than one
					// possible value and more than one index. The first index is not looked up;
					// the current ValuePresentation stands in its place. Each later index selects
					// an entry from IndexStrings_AsPossibleLogicItems; for example, ValueByIndex
					// [2, 5] gives the current value and then the text for entry 5.
					List<int> possibleValues = iecSetting.ValueByIndex;
					if ((iecSetting.PossibleValuesCount() > 1) && (possibleValues.Count > 1))
					{
						LogicItemList indexStringsAsSettingValues = iecSetting.IndexStrings_AsPossibleLogicItems();

						listCreated = true;
						Boolean first = true;
						foreach (int i in possibleValues)
						{
							if (first)
							{
								elements.Add(FormatValue(setting.ValuePresentation, setting.Unit));
								first = false;
							}
							else
								elements.Add(FormatValue(indexStringsAsSettingValues[i].Clone().ToString(), setting.Unit));
						}
					}
				}

				// create standard list with one set value, if there are no other possible values
				if (!listCreated)
				{
					elements.Add(FormatValue(setting.ValuePresentation, setting.Unit));
					if (iecSetting.ValueByLogicItemList.Count == 1)
					{
						if (!(iecSetting.ValueByLogicItemList[0].LClass.Equals(LogicClass.NOT_SET)))
							elements.Add(FormatValue(iecSetting.ValueByLogicItemList[0].ToStringWithClass.ToString(), setting.Unit));
					}
				}
			}
			else
			{
				// Settings that are not AIec103Setting yield a single entry holding their
				// presented value.
				elements.Add(FormatValue(setting.ValuePresentation, setting.Unit));
			}

			return elements;
		}

		/// <summary>
		///  ReadDocument
		/// </summary>
		protected override Int32 ReadDocument(AFileSetting fileToOpen, IFileProxy proxy)
		{
			// The result stays -1 when fileToOpen is not an AIec103File; otherwise it is whatever
			// the chosen Read call returns.
			Int32 result = -1;
			var file = fileToOpen as Studio.Data.Driver.File.Iec103.AIec103File;
			if (file != null)
			{
				if (proxy.Data == null)
				{
					result = file.Read();
				}
				else
				{
					var folder = proxy.Data.GetFirstParentByType<Studio.Data.Model.Configuration.DataFileFolder>();

					if (folder == null)
					{
						result = file.Read();
					}
					else
					{
						Boolean existBinaryData = false;
						// The first data file of type IEC103_BINARY_DATA wins: its full path is
						// passed to Read and the search stops. When none is found, the plain Read
						// below is used.
						foreach (Studio.Data.Model.Configuration.DataFile dataFile in folder.Elements)
						{
							if (dataFile.DataFileType == Studio.Data.Model.DataFileType.IEC103_BINARY_DATA)
							{
								string path = FileUtilities.GetFullPath(dataFile);
								existBinaryData = true;
								result = file.Read(path);
								break;
							}
						}
						if (!existBinaryData)
						{
							result = file.Read();
						}
					}
				}
			}

			return result;
		}
	}
}
