/*
 * Builds a tree of display groups over a device's settings and answers lookups on it. A subclass
 * fills the settings dictionary in LoadSettingsInternally. LoadSettingsTemplate then reads a
 * schema-validated XML template that names settings, sets their value types, value items and
 * units, and places each under a SettingGroup in Root. The template also loads matrices and lays
 * out their connection settings as groups under a matching template group. LoadSettingNames must
 * then index the settings by display-name hash before GetSetting(string) can find anything.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using System.Xml.Schema;
using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Interface;
using Lorvenia.SettingConverter.Interface.Progress;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Interface.SettingFiles;
using Lorvenia.SettingConverter.Properties;
using Lorvenia.SettingConverter.Rules;
using Lorvenia.SettingConverter.Rules.Units;
using Lorvenia.SettingConverter.SettingFiles.Matrices;
using Lorvenia.SettingConverter.Tools;

namespace Lorvenia.SettingConverter.SettingFiles
{
	/// <summary>
	/// Settings are keyed by ItemFullName. The template decorates settings already in this
	/// dictionary and adds only the derived bit settings.
	/// </summary>
	public abstract class SettingFile : BaseFile, ISettingFile
	{
		public SettingFileType FileType { get; protected set; }
		protected readonly Dictionary<string, Setting> settings = new Dictionary<string, Setting>();
		/// <summary>
		/// Maps a DisplayNameHash to every setting sharing it, so one name can resolve to several
		/// settings that differ only by their group path.
		/// </summary>
		protected readonly Dictionary<string, List<Setting>> settingNames = new Dictionary<string, List<Setting>>();
		protected readonly Dictionary<string, Matrix> matrices = new Dictionary<string, Matrix>();
		public SettingGroup Root { get; } = new SettingGroup(string.Empty);
		public string FilePrefix { get; }
		public string Product { get; }
		public IEnumerable<Matrix> Matrices => matrices.Values;
		public IDevice Device { get; protected set; }

		protected SettingFile(string filePath, SettingFileType fileType, string filePrefix, string product) : base(filePath)
		{
			FileType = fileType;
			// The " -> " separator is part of FilePrefix, and every bit setting built from the
			// template receives this prefix.
			FilePrefix = filePrefix + " -> ";
			Product = product;
		}

		public virtual void Clear()
		{
			settings.Clear();
			settingNames.Clear();
			matrices.Clear();
			Root.Clear();
		}

		/// <summary>
		/// Errors are cleared first, so this call starts a new error list. Any exception becomes an
		/// error and a false result. The completed event fires in finally, so it always pairs with
		/// the started event.
		/// </summary>
		public bool LoadSettings()
		{
			bool success = true;
			ClearErrors();
			try {
				OnOperationStageStarted(new OperationStartedEventArgs(Resources.LoadingSettingFileStarted, FilePath));
				success = LoadSettingsInternally();
			} catch (Exception ex) {
				AddException(Resources.AnExceptionOccurredWhileReadingTheFile, FilePath, ex.Message);
				success = false;
			} finally {
				OnOperationStageCompleted(new OperationCompletedEventArgs(Resources.LoadingSettingFileCompleted, FilePath));
			}
			return success;
		}

		protected abstract bool LoadSettingsInternally();

		/// <summary>
		/// Errors are not cleared here. The Errors.Count check in the internal method therefore
		/// also counts errors left by an earlier LoadSettings.
		/// </summary>
		public bool LoadSettingsTemplate(string filePath, string schemaFilePath)
		{
			bool success = true;
			try {
				OnOperationStageStarted(new OperationStartedEventArgs(Resources.LoadingSettingTemplateFileStarted, filePath));
				success = LoadSettingsTemplateInternally(filePath, schemaFilePath);
			} catch (Exception ex) {
				AddException(Resources.AnExceptionOccurredWhileReadingTheFile, filePath, ex.Message);
				success = false;
			} finally {
				OnOperationStageCompleted(new OperationCompletedEventArgs(Resources.LoadingSettingTemplateFileCompleted, filePath));
			}
			return success;
		}

		protected virtual bool LoadSettingsTemplateInternally(string filePath, string schemaFilePath)
		{
			XNamespace ns = @"http://www.vendor.example/LORVENIA/SettingConverter/SettingNames";
			XmlSchemaSet schemaSet = new XmlSchemaSet();
			// Schema violations are not thrown. ValidationEventHandler records them in Errors
			// while XDocument.Load reads through the validating reader.
			schemaSet.Add(ns.NamespaceName, schemaFilePath);
			XDocument doc;
			using (System.Xml.XmlReader reader = XmlValidatedReader.GetReader(filePath, schemaSet,
				new ValidationEventHandler(ValidationEventHandler))) {
				doc = XDocument.Load(reader);
			}
			// The template is processed only when reading produced no errors at all.
			bool success = (Errors.Count == 0);

			if (success) {
				// The step count sums every setting and connection element anywhere in the
				// document, not only those reached through groups.
				int stepCount = doc.Descendants(ns + "setting").Count() + doc.Descendants(ns + "connection").Count();
				SetStepCount(stepCount);
				// Top-level groups load in order, and the loop stops at the first group that
				// reports failure.
				IEnumerable<XElement> groups = doc?.Element(ns + "template")?.Element(ns + "settings")?.Elements(ns + "group");
				if (groups != null) {
					foreach (XElement group in groups) {
						success = LoadSettingsTemplateGroup(ns, group, Root);
						if (!success) {
							break;
						}
					}
				}
			}

			// Matrices are loaded after groups because each matrix attaches to a group of Root
			// that the group pass created.
			if (success) {
				IEnumerable<XElement> matrices = doc?.Element(ns + "template")?.Element(ns + "matrices")?.Elements(ns + "matrix");
				if (matrices != null) {
					foreach (XElement matrix in matrices) {
						success = LoadSettingsTemplateMatrix(ns, matrix, Root);
						if (!success) {
							break;
						}
					}
				}
			}

			// Units are resolved last, after groups and matrices, because a UnitId names another
			// setting whose Value and ValueItems must already be loaded. A literal Unit symbol
			// takes priority over UnitId. Example: UnitId points at an enum setting with Value "2"
			// and ValueItems {"2": "mV"}, so "mV" is parsed as the unit.
			if (success) {
				foreach (Setting setting in settings.Values) {
					SettingScalarProperty unitProperty = setting.GetScalarProperty("Unit");
					if (unitProperty != null) {
						Unit unit = UnitParser.Parse(unitProperty.GetValue());
						setting.SetUnit(unit);
					}
					else {
						SettingScalarProperty unitIdProperty = setting.GetScalarProperty("UnitId");
						if (unitIdProperty != null) {
							string unitId = unitIdProperty.GetValue();
							IItemId unitItemId = CreateSettingIdentifier(unitId);
							Setting unitSetting = GetSetting(unitItemId);
							if (unitSetting != null) {
								SettingScalarProperty valueProperty = unitSetting.GetScalarProperty("Value");
								Unit unit = UnitParser.Parse(unitSetting.GetMapProperty("ValueItems").GetValue(valueProperty.GetValue()));
								setting.SetUnit(unit);
							}
						}
					}
				}
			}
			return success;
		}

		/// <summary>
		/// A group element without a non-empty trimmed name is skipped, together with all its
		/// settings and subgroups.
		/// </summary>
		private bool LoadSettingsTemplateGroup(XNamespace ns, XElement element, SettingGroup parentGroup)
		{
			bool success = true;
			if (element != null) {
				string displayName = element?.Element(ns + "name")?.Value?.Trim();
				if (!string.IsNullOrEmpty(displayName)) {
					// Name and DisplayName both take the template name. BaseDisplayName records
					// the parent's full path, which later feeds the path matching in
					// GetSetting(string).
					SettingGroup group = new SettingGroup(displayName) { DisplayName = displayName, BaseDisplayName = parentGroup.FullDisplayName };
					XElement xNames = element?.Element(ns + "names");
					if (xNames != null) {
						string id = xNames?.Element(ns + "id")?.Value;
						group.NameIdentifier = id;
						IEnumerable<XElement> xItems = xNames?.Element(ns + "items")?.Elements(ns + "item");
						foreach (XElement xItem in xItems) {
							string key = xItem.Element(ns + "key").Value;
							string value = xItem.Element(ns + "value").Value;
							group.AddName(key, value);
						}
					}
					parentGroup.AddGroup(group);

					// Each child of the settings element counts as one progress step, whether or
					// not its id resolves. Unresolved ids are only logged.
					IEnumerable<XElement> xSettingsGroups = element?.Element(ns + "settings")?.Elements();
					if (xSettingsGroups != null) {
						foreach (XElement xSettingsGroup in xSettingsGroups) {
							PerformStep();
							LoadSettingsTemplateSetting(ns, xSettingsGroup, group);
						}
					}

					// Nested groups recurse with this group as parent, which builds the tree to
					// any depth.
					IEnumerable<XElement> xGroups = element?.Element(ns + "groups")?.Elements();
					if (xGroups != null) {
						foreach (XElement xGroup in xGroups) {
							LoadSettingsTemplateGroup(ns, xGroup, group);
						}
					}
				}
			}
			return success;
		}

		/// <summary>
		/// Returns false only when the id is not in the settings dictionary. The setting placed in
		/// the group may be a derived bit setting instead of the named one.
		/// </summary>
		private bool LoadSettingsTemplateSetting(XNamespace ns, XElement element, SettingGroup group)
		{
			Setting setting = LoadSettingsTemplateSetting(ns, element);
			bool success = (setting != null);
			if (setting != null) {
				setting.BaseDisplayName = group.FullDisplayName;
				group.AddSetting(setting);
			}
			return success;
		}

		/// <summary>
		/// Only settings that already exist are decorated. An unknown or empty id yields null,
		/// because CreateSettingIdentifier returns null for an empty name.
		/// </summary>
		private Setting LoadSettingsTemplateSetting(XNamespace ns, XElement element)
		{
			if (element == null) {
				return null;
			}
			string itemFullName = element.Element(ns + "id")?.Value;
			IItemId itemIdentifier = CreateSettingIdentifier(itemFullName);
			Setting setting = GetSetting(itemIdentifier);
			if (setting != null) {
				// Convertible is true if a convertible element is present, whatever it contains.
				bool convertible = (element.Element(ns + "convertible") != null);
				setting.Convertible = convertible;
				string displayName = element.Element(ns + "name")?.Value?.Trim() ?? string.Empty;
				XElement xSetting = element.Element(ns + "value");
				if (xSetting != null) {
					// Only the first child of the value element is read. Its local name picks the
					// value type, and any other name gives Unknown.
					XElement xValue = xSetting.Elements()?.FirstOrDefault();
					if (xValue != null) {
						switch (xValue.Name.LocalName) {
							case "int":
								setting.ValueType = SettingValueType.Int;
								break;
							case "enum":
								setting.ValueType = SettingValueType.Enum;
								break;
							case "radio":
								setting.ValueType = SettingValueType.Radio;
								break;
							case "check":
								setting.ValueType = SettingValueType.Check;
								break;
							case "matrix":
								setting.ValueType = SettingValueType.Matrix;
								break;
							case "text":
								setting.ValueType = SettingValueType.Text;
								break;
							case "datetime":
								setting.ValueType = SettingValueType.DateTime;
								break;
							case "bit":
								setting.ValueType = SettingValueType.Bit;
								break;
							case "bitmask":
								setting.ValueType = SettingValueType.BitMask;
								break;
							default:
								setting.ValueType = SettingValueType.Unknown;
								break;
						}

						switch (setting.ValueType) {
							case SettingValueType.Enum:
							case SettingValueType.Radio:
								// Enum and radio settings get a ValueItems map from raw value keys
								// to display texts. The UnitId resolution reads this same map.
								SettingMapProperty mapProperty = new SettingMapProperty(setting, "ValueItems", false);
								foreach (XElement xValueItem in xValue.Elements(ns + "item")) {
									string key = xValueItem.Element(ns + "key").Value;
									string value = xValueItem.Element(ns + "value").Value;
									mapProperty.Values.Add(key, value);
								}
								setting.AddProperty(mapProperty);
								break;
							case SettingValueType.Bit:
								// A bit entry does not decorate the named setting. It derives a
								// new enum setting from one bit of the parent's Value, and that
								// setting is returned in place of the parent. The parent keeps
								// ValueType Bit. If the parent has no Value property, nothing is
								// derived.
								SettingScalarProperty valueProperty = setting.GetScalarProperty("Value");
								if (valueProperty != null) {
									string parentValue = valueProperty.GetValue();
									string bitBase = xValue.Element(ns + "base").Value;
									string bitIndex = xValue.Element(ns + "index").Value;
									string bitValue = xValue.Element(ns + "value").Value;
									int bitBaseInt = ExpressionFactory.ConvertToInt(bitBase);
									int bitIndexInt = ExpressionFactory.ConvertToInt(bitIndex);
									// The derived name depends on the bit state the template
									// describes. Example: id "X", index 3 and value "1" give
									// "X_BIT3_ON", while value "0" gives "X_BIT3_OFF".
									string bitSettingFullName = string.Format(Globals.InternalFormatProvider, bitValue == "1" ? "{0}_BIT{1}_ON" : "{0}_BIT{1}_OFF", itemFullName, bitIndexInt);
									Setting bitSetting = new Setting(CreateSettingIdentifier(bitSettingFullName), FilePrefix, displayName, true) {
										Convertible = true,
										ValueType = SettingValueType.Enum
									};
									// The derived setting's Value is "1" when that bit of the
									// parent's value, read in the given base, is set, and "0"
									// otherwise.
									string bitSettingValue = ExpressionFactory.TestBit(parentValue, bitIndexInt, bitBaseInt) ? "1" : "0";
									SettingScalarProperty bitSettingValueProperty = new SettingScalarProperty(bitSetting, "Value", bitSettingValue, true);
									bitSetting.AddProperty(bitSettingValueProperty);
									SettingMapProperty bitMapProperty = new SettingMapProperty(bitSetting, "ValueItems", false);
									foreach (XElement xValueItem in xValue.Elements(ns + "item")) {
										string key = xValueItem.Element(ns + "key").Value;
										string value = xValueItem.Element(ns + "value").Value;
										bitMapProperty.Values.Add(key, value);
									}
									bitSetting.AddProperty(bitMapProperty);
									// The derived setting is registered so id lookups and unit
									// resolution can reach it. A name already present is only
									// logged.
									if (!settings.ContainsKey(bitSetting.Id.ItemFullName)) {
										settings.Add(bitSetting.Id.ItemFullName, bitSetting);
									}
									else {
										Loggers.Debug("Setting Id '{0}' already exists.", bitSetting.Id);
									}
									setting = bitSetting;
								}
								break;
						}
					}

					// Only the first child of unit is read: symbol stores a literal Unit and id
					// stores a UnitId. Both are resolved in the final pass of
					// LoadSettingsTemplateInternally.
					XElement xUnit = xSetting.Element(ns + "unit")?.Elements()?.FirstOrDefault();
					if (xUnit != null) {
						switch (xUnit.Name.LocalName) {
							case "symbol":
								setting.AddProperty(new SettingScalarProperty(setting, "Unit", xUnit.Value, false));
								break;
							case "id":
								setting.AddProperty(new SettingScalarProperty(setting, "UnitId", xUnit.Value, false));
								break;
						}
					}
				}
				// The display name is applied even when there is no value element, and becomes
				// empty when the name element is missing.
				setting.DisplayName = displayName;
			}
			else {
				Loggers.Debug(Resources.SettingErrorSettingWithIdNotFound, itemIdentifier);
			}
			return setting;
		}

		/// <summary>
		/// Reads the matrix id, categories, inputs, outputs and connections, then mirrors them into
		/// the display tree under the group that has the matrix's name. It returns false only when
		/// that group is missing.
		/// </summary>
		private bool LoadSettingsTemplateMatrix(XNamespace ns, XElement element, SettingGroup parentGroup)
		{
			bool success = true;
			if (element != null) {
				string itemFullName = element?.Element(ns + "id")?.Value?.Trim();
				string displayName = element?.Element(ns + "name")?.Value?.Trim();
				GenericMatrix matrix = new GenericMatrix(ItemId.ParseMatrixIdentifier(itemFullName), displayName);
				string label = element?.Element(ns + "label")?.Value;

				foreach (XElement xInputsCategory in element?.Elements(ns + "inputsCategory")) {
					string categoryId = xInputsCategory?.Element(ns + "id")?.Value;
					string categoryName = xInputsCategory?.Element(ns + "name")?.Value;
					int iCategoryId = ExpressionFactory.ConvertToInt(categoryId);
					matrix.AddInputsCategory(iCategoryId, categoryName);
				}

				foreach (XElement xInput in element?.Elements(ns + "input")) {
					string itemId = xInput?.Element(ns + "id")?.Value;
					string categoryId = xInput?.Element(ns + "categoryId")?.Value;
					string itemName = xInput?.Element(ns + "name")?.Value;
					bool convertible = (xInput?.Element(ns + "convertible") != null);

					int iItemId = ExpressionFactory.ConvertToInt(itemId);
					int iCategoryId = ExpressionFactory.ConvertToInt(categoryId);
					matrix.AddInput(iItemId, iCategoryId, itemName, convertible);
				}

				foreach (XElement xOutputsCategory in element?.Elements(ns + "outputsCategory")) {
					string categoryId = xOutputsCategory?.Element(ns + "id")?.Value;
					string categoryName = xOutputsCategory?.Element(ns + "name")?.Value;
					int iCategoryId = ExpressionFactory.ConvertToInt(categoryId);
					matrix.AddOutputsCategory(iCategoryId, categoryName);
				}

				foreach (XElement xOutput in element?.Elements(ns + "output")) {
					string itemId = xOutput?.Element(ns + "id")?.Value;
					string categoryId = xOutput?.Element(ns + "categoryId")?.Value;
					string itemName = xOutput?.Element(ns + "name")?.Value;
					bool convertible = (xOutput?.Element(ns + "convertible") != null);

					int iItemId = ExpressionFactory.ConvertToInt(itemId);
					int iCategoryId = ExpressionFactory.ConvertToInt(categoryId);
					matrix.AddOutput(iItemId, iCategoryId, itemName, convertible);
				}

				// Connection settings go through the same setting loader, so enum, bit and unit
				// handling applies to them. A connection whose setting id is unknown is dropped.
				// All connections get the type Unknown.
				foreach (XElement xConnection in element?.Elements(ns + "connection")) {
					string inputId = xConnection.Element(ns + "inputId")?.Value;
					string outputId = xConnection.Element(ns + "outputId")?.Value;
					XElement settingElement = xConnection.Element(ns + "setting");

					int iInputId = ExpressionFactory.ConvertToInt(inputId);
					int iOutputId = ExpressionFactory.ConvertToInt(outputId);
					Setting setting = LoadSettingsTemplateSetting(ns, settingElement);

					if (setting != null) {
						matrix.AddConnection(iInputId, iOutputId, MatrixConnectionType.Unknown, setting);
					}
				}

				// A second matrix with the same ItemFullName is logged and ignored entirely, so no
				// groups are built for it.
				if (!matrices.ContainsKey(matrix.Id.ItemFullName)) {
					matrices.Add(matrix.Id.ItemFullName, matrix);
					// The group is found among the direct children of parentGroup by ignoring case
					// and trimming slashes from the id. Example: id "/MTX/" matches a group named
					// "mtx".
					string matrixGroupName = matrix.Id.ItemFullName.Trim('/');
					SettingGroup matrixGroup = parentGroup.Groups.FirstOrDefault(x => string.Compare(x.Name, matrixGroupName, StringComparison.OrdinalIgnoreCase) == 0);
					if (matrixGroup != null) {
						matrixGroup.Name = matrix.FullDisplayName;
						matrixGroup.DisplayName = matrix.FullDisplayName;
						matrixGroup.BaseDisplayName = parentGroup.FullDisplayName;
						SettingGroup subGroup = matrixGroup;
						// With a label, items go into a label subgroup. Without one, they go
						// straight into the matrix group.
						if (!string.IsNullOrEmpty(label)) {
							subGroup = new SettingGroup(label) { DisplayName = label, BaseDisplayName = matrixGroup.FullDisplayName };
							matrixGroup.AddGroup(subGroup);
						}

						// Category groups are created only when both sides have more than one
						// category. Input category groups hang off matrixGroup, not the label
						// subgroup. When only one side has several categories, the loops still run
						// for each category pair, so each input gets one item group per output
						// category in the same subgroup.
						bool multipleCategories = matrix.InputsCategories.Count() > 1 && matrix.OutputsCategories.Count() > 1;
						foreach (GenericMatrixItemsCategory inputsCategory in matrix.InputsCategories) {
							SettingGroup inputSubGroup = subGroup;
							if (multipleCategories) {
								inputSubGroup = new SettingGroup(inputsCategory.Name) { DisplayName = inputsCategory.Name, BaseDisplayName = matrixGroup.FullDisplayName };
								matrixGroup.AddGroup(inputSubGroup);
							}

							foreach (GenericMatrixItemsCategory outputsCategory in matrix.OutputsCategories) {
								SettingGroup outputSubGroup = inputSubGroup;
								if (multipleCategories) {
									outputSubGroup = new SettingGroup(outputsCategory.Name) { DisplayName = outputsCategory.Name, BaseDisplayName = inputSubGroup.FullDisplayName };
									inputSubGroup.AddGroup(outputSubGroup);
								}

								// Each input becomes a group. Every output that has a connection
								// with it adds that connection's setting, renamed to the output's
								// name, so the path reads matrix, input, output.
								foreach (GenericMatrixItem input in matrix.Inputs.Where(x => x.GroupId == inputsCategory.Id)) {
									SettingGroup itemGroup = new SettingGroup(input.Name) { DisplayName = input.Name, BaseDisplayName = outputSubGroup.FullDisplayName };
									outputSubGroup.AddGroup(itemGroup);
									foreach (GenericMatrixItem output in matrix.Outputs.Where(x => x.GroupId == outputsCategory.Id)) {
										if (matrix.Connections.TryGetValue((input.Id, output.Id), out GenericMatrixConnection connection)) {
											connection.Setting.DisplayName = output.Name;
											connection.Setting.BaseDisplayName = itemGroup.FullDisplayName;
											itemGroup.AddSetting(connection.Setting);
										}
									}
								}
							}
						}
						matrixGroup.Trim();
					}
					else {
						AddError(
							string.Format(Globals.ErrorMessageFormatProvider, Resources.SettingTemplateErrorMatrixGroupNotFound,
								matrixGroupName));
						success = false;
					}
				}
				else {
					Loggers.Debug("Matrix Id '{0}' already exists.", matrix.Id);
				}
			}
			return success;
		}

		/// <summary>
		/// Collects schema validation messages as errors instead of throwing, so every violation is
		/// reported.
		/// </summary>
		private void ValidationEventHandler(object sender, ValidationEventArgs e)
		{
			AddError(e.Message);
		}

		/// <summary>
		/// Call this after the template has set DisplayName and BaseDisplayName, because
		/// CreateHashes derives the hashes from them. Settings sharing a hash are kept together in
		/// one list.
		/// </summary>
		public bool LoadSettingNames()
		{
			bool success = true;
			foreach (Setting setting in settings.Values) {
				setting.CreateHashes();
				if (settingNames.TryGetValue(setting.DisplayNameHash, out List<Setting> list)) {
					list.Add(setting);
				}
				else {
					settingNames.Add(setting.DisplayNameHash, new List<Setting> { setting });
				}
			}
			return success;
		}

		public virtual Setting GetSetting(IItemId id)
		{
			return (((id != null) && (id.ItemFullName != null) && settings.ContainsKey(id.ItemFullName)) ? settings[id.ItemFullName] : null);
		}

		/// <summary>
		/// Spaces and no-break spaces are removed, the text is upper-cased and split on the tree
		/// separator. The last segment is looked up exactly in settingNames. The remaining segments
		/// must appear in order, though not necessarily next to each other, among the segments of
		/// the setting's BaseDisplayNameHash. Example: query segments [A, C, NAME] against base [A,
		/// B, C] advance p at A and at C, reaching 2, so it matches; base [C, A] does not. A query
		/// with no segments returns an empty list.
		/// </summary>
		public virtual IEnumerable<Setting> GetSetting(string fullDisplayName)
		{
			string[] item = fullDisplayName.Replace(Globals.Space, null).Replace(Globals.NoBreakSpace, null).ToUpperInvariant().Split(Globals.SettingTreeSeparator, StringSplitOptions.RemoveEmptyEntries);
			List<Setting> result = new List<Setting>();
			if (item.Length > 0) {
				string first = item[item.Length - 1];
				string[] rest = item.Take(item.Length - 1).ToArray();
				if (settingNames.TryGetValue(first, out List<Setting> list)) {
					foreach (Setting setting in list) {
						string[] settingItem = setting.BaseDisplayNameHash.Split(Globals.SettingTreeSeparator, StringSplitOptions.RemoveEmptyEntries);
						int p = 0;
						// The loop also stops once fewer base segments remain than query segments
						// still unmatched, since no match is possible after that point.
						for (int i = 0; (i < settingItem.Length) && (p < rest.Length) && (settingItem.Length - i >= rest.Length - p); i++) {
							if (string.Compare(settingItem[i], rest[p], StringComparison.Ordinal) == 0) {
								p++;
							}
						}
						if (p == rest.Length) {
							result.Add(setting);
						}
					}
				}
			}
			return result;
		}

		/// <summary>
		/// id must not be null. ItemProperty picks which property of the setting is returned as the
		/// operand.
		/// </summary>
		public virtual IOperand GetSettingOperand(IItemId id)
		{
			Setting setting = (settings.ContainsKey(id.ItemFullName) ? settings[id.ItemFullName] : null);
			return (setting != null ? setting.GetProperty(id.ItemProperty) : null);
		}

		/// <summary>
		/// Returns null both for a missing setting or property and for a non-scalar result such as
		/// a map property.
		/// </summary>
		public virtual IScalarOperand GetScalarItem(IItemId id)
		{
			IOperand item = GetSettingOperand(id);
			return ((item != null) && (item.ResultType == OperandResultType.Scalar) ? item as IScalarOperand : null);
		}

		public virtual Matrix GetMatrix(IItemId id)
		{
			return (matrices.ContainsKey(id.ItemFullName) ? matrices[id.ItemFullName] : null);
		}

		/// <summary>
		/// Returns null for a null or empty name, which makes GetSetting(IItemId) return null
		/// instead of failing.
		/// </summary>
		private IItemId CreateSettingIdentifier(string itemFullName)
		{
			IItemId result = null;
			if (!string.IsNullOrEmpty(itemFullName)) {
				result = new ItemId(FileType, itemFullName);
			}
			return result;
		}
	}
}
