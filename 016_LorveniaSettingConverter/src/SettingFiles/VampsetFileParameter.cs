/*
 * Represents one parameter of a vampset settings file as a Setting, and turns the raw text
 * properties attached to it into typed metadata. Properties arrive one at a time through
 * AddProperty. After the base class accepts one, Label and Desc are cached, Unit is parsed into a
 * unit, and Range is decoded into a value type, a numeric format and derived Min, Max, Step or
 * ValueItems properties, which go through the same AddProperty. UpdateProperties keeps the Range
 * text and the derived Min, Max and Step in step when either side is edited, but only for RANGE
 * ranges. A separate list of per-value names, built by InitReportDisplayNames, lets
 * GetFullDisplayName label each value slot in reports.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Interface.SettingFiles;
using Lorvenia.SettingConverter.Rules;
using Lorvenia.SettingConverter.Rules.Units;
using Lorvenia.SettingConverter.Tools;

namespace Lorvenia.SettingConverter.SettingFiles
{
	/// <summary>
	///     A vampset item.
	/// </summary>
	public class VampsetFileParameter : Setting, IVampsetItem
	{
		/// <summary>
		/// Shared by every instance; used only to split the item list of ENUM and SET ranges into
		/// ValueItems.
		/// </summary>
		private static readonly StringEnumParser StringEnumParser = new StringEnumParser();

		/// <summary>
		/// Fixed position given to each recognised property once the base class accepts it, from
		/// Unit at 1 to ItemRead at 15. Names not listed here, including the derived Min, Max, Step
		/// and ValueItems, keep whatever Index they already had.
		/// </summary>
		private static readonly Dictionary<string, int> PropertyIndexes = new Dictionary<string, int>
		{
			{ "Unit", 1 },
			{ "Length", 2 },
			{ "Label", 3 },
			{ "Desc", 4 },
			{ "Access", 5 },
			{ "ReadAccess", 6 },
			{ "WriteAccess", 7 },
			{ "Range", 8 },
			{ "Value", 9 },
			{ "ValuePrev", 10 },
			{ "TypeFlags", 11 },
			{ "DependValue", 12 },
			{ "ValueCount", 13 },
			{ "ValueType", 14 },
			{ "ItemRead", 15 }
		};

		/// <summary>
		/// One display name per value slot, null until InitReportDisplayNames runs; while it is
		/// null, GetFullDisplayName falls back to the base result.
		/// </summary>
		private List<string> reportDisplayNames;

		/// <summary>
		///     The label.
		/// </summary>
		private SettingScalarProperty label;

		/// <summary>
		///     The description.
		/// </summary>
		private SettingScalarProperty description;

		/// <summary>
		///     Initializes a new instance of the <see cref="VampsetFileParameter" /> class.
		/// </summary>
		/// <param name="id">The id.</param>
		/// <param name="prefix">The prefix.</param>
		/// <param name="name">The name.</param>
		/// <param name="nameIndent">The name indent</param>
		/// <param name="globalType">The global type.</param>
		/// <param name="localType">The local type.</param>
		/// <param name="native">Native ?</param>
		public VampsetFileParameter(IItemId id, string prefix, string name, string nameIndent,
			VampsetFileParameterType globalType, VampsetFileParameterType localType, bool native) : base(id, prefix, name, true)
		{
			NameIndent = nameIndent;
			GlobalType = globalType;
			LocalType = localType;
			// An EmptyLine global type marks the item as not convertible; every other global type
			// leaves it convertible.
			Convertible = globalType != VampsetFileParameterType.EmptyLine;
			Native = native;
		}

		/// <summary>
		///     Gets the name indent.
		/// </summary>
		/// <value>The name indent.</value>
		public string NameIndent { get; }

		/// <summary>
		///     Gets the global type.
		/// </summary>
		/// <value>The global type.</value>
		public VampsetFileParameterType GlobalType { get; }

		/// <summary>
		///     Gets the local type.
		/// </summary>
		/// <value>The local type.</value>
		public VampsetFileParameterType LocalType { get; }

		/// <summary>
		///     Gets the native bool.
		/// </summary>
		/// <value>The native.</value>
		public bool Native { get; }

		/// <summary>
		///     Gets the type of the range.
		/// </summary>
		/// <value>The type of the range.</value>
		public VampsetFileParameterRangeType RangeType { get; protected set; }

		/// <summary>
		///     Gets a value indicating whether this instance has a label.
		/// </summary>
		/// <value><c>true</c> if this instance has label; otherwise, <c>false</c>.</value>
		public bool HasLabel => label != null;

		/// <summary>
		///     Gets or sets the label.
		/// </summary>
		/// <value>The label.</value>
		public string Label
		{
			get
			{
				// Empty when no Label property was added, otherwise the stored value with
				// surrounding whitespace trimmed.
				return label == null
					? string.Empty
					: label.GetValue().Trim();
			}

			set
			{
				// Writes are dropped silently when there is no Label property, and TranslatedLabel
				// is not refreshed by them.
				if (label != null) label.SetValue(value);
			}
		}

		/// <summary>
		/// Set to the trimmed label when the Label property is added; later edits to Label do not
		/// change it.
		/// </summary>
		public string TranslatedLabel { get; set; }

		/// <summary>
		///     Gets a value indicating whether this instance has a description.
		/// </summary>
		/// <value><c>true</c> if this instance has description; otherwise, <c>false</c>.</value>
		public bool HasDescription => description != null;

		/// <summary>
		///     Gets or sets the description.
		/// </summary>
		/// <value>The description.</value>
		public string Description
		{
			get
			{
				// Empty when no Desc property was added, otherwise the stored value trimmed.
				return description == null
					? string.Empty
					: description.GetValue().Trim();
			}

			set
			{
				// Dropped silently without a Desc property; neither TranslatedDescription nor
				// DisplayName follows the change.
				if (description != null) description.SetValue(value);
			}
		}

		/// <summary>
		/// Set to the trimmed description when the Desc property is added, and independent of it
		/// afterwards.
		/// </summary>
		public string TranslatedDescription { get; set; }

		/// <summary>
		///     Is this a literal(Int) Do not show in header, and cannot be deleted.
		/// </summary>
		/// <value><c>true</c> if this instance is literal; otherwise, <c>false</c>.</value>
		public bool IsLiteral => ExpressionFactory.IsInt(Name);

		/// <summary>
		/// Fills one slot per value with the current DisplayName, which is the description once a
		/// Desc property has been added. Must run before AddReportDisplayName, which does not check
		/// for a null list.
		/// </summary>
		public void InitReportDisplayNames()
		{
			var count = GetValueCount();
			var list = Enumerable.Repeat(DisplayName, count);
			reportDisplayNames = new List<string>(list);
		}

		public void AddReportDisplayName(int index, string value)
		{
			// Indexes past the slots made by InitReportDisplayNames are ignored rather than
			// growing the list.
			if (index < reportDisplayNames.Count)
			{
				reportDisplayNames[index] = value;
			}
		}
		

		public override string GetFullDisplayName(int index)
		{
			// For example, with BaseDisplayName "Relay" and slot 2 holding "Output 2", index 2
			// gives "Relay -> Output 2". An index beyond the slots, or no slots at all, defers to
			// the base class.
			if (reportDisplayNames != null && index < reportDisplayNames.Count)
			{
				return $"{BaseDisplayName} -> {reportDisplayNames[index]}";
			}
			return base.GetFullDisplayName(index);
		}
		
		
		/// <summary>
		///     Adds the property.
		/// </summary>
		/// <param name="property">The property.</param>
		/// <returns>bool.</returns>
		public override bool AddProperty(SettingProperty property)
		{
			// The base class decides whether the property is accepted; all the side effects below
			// happen only on success.
			var result = base.AddProperty(property);
			if (result)
			{
				switch (property.Name)
				{
					case "Label":
						// The as cast leaves label null for a non-scalar property, so HasLabel
						// then reports false.
						label = property as SettingScalarProperty;
						TranslatedLabel = Label;
						break;

					case "Desc":
						description = property as SettingScalarProperty;
						TranslatedDescription = Description;
						// The description also becomes the display name, which
						// InitReportDisplayNames later copies into each slot.
						DisplayName = Description;
						break;

					case "Range":
						// May call AddProperty recursively for Min, Max, Step or ValueItems before
						// this outer call assigns the Range index.
						ProcessRangeProperty(property);
						break;

					case "Unit":
						ProcessUnitProperty(property);
						break;
				}
				//index
				if (PropertyIndexes.TryGetValue(property.Name, out var index))
				{
					property.Index = index;
				}
			}

			return result;
		}

		/// <summary>
		///     Updates the additional properties.
		/// </summary>
		/// <param name="propertyName">Name of the property.</param>
		/// <remarks>If you edit one property, used by other</remarks>
		public override void UpdateProperties(string propertyName)
		{
			switch (propertyName)
			{
				case "Min":
				case "Max":
				case "Step":
					// Only a RANGE range keeps its bounds in the Range text; for other range kinds
					// Min, Max and Step are fixed and no text is rebuilt.
					if (RangeType == VampsetFileParameterRangeType.RANGE)
					{
						var minProperty = GetScalarProperty("Min");
						var maxProperty = GetScalarProperty("Max");
						var stepProperty = GetScalarProperty("Step");
						var rangeProperty = GetScalarProperty("Range");

						var min = minProperty.GetValue();
						var max = maxProperty.GetValue();
						var step = stepProperty.GetValue();

						// The keyword in tab[0] is kept. A Range of exactly three tokens keeps
						// that shape and drops Step; any other count is rewritten with four. For
						// example, "RANGE 0 100" with Max edited to 200 becomes "RANGE 0 200", and
						// "RANGE 0 100 5" with Step edited to 10 becomes "RANGE 0 100 10".
						var tab = rangeProperty.GetValue().Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);

						var range = tab.Length == 3
							? string.Join(" ", tab[0], min, max)
							: string.Join(" ", tab[0], min,  max, step);
						rangeProperty.SetValue(range);
					}
					break;

				case "Range":
					// Edited Range text flows the other way: its tokens overwrite the existing
					// Min, Max and Step values. The same type detection as ProcessRangeProperty is
					// used, but no properties are added and RangeType is not changed.
					var rangeTab = GetScalarProperty("Range").GetValue().Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
					if (RangeType == VampsetFileParameterRangeType.RANGE)
					{
						if (rangeTab.Length >= 3)
						{
							// Decimal places come only from the minimum token: "RANGE 1.50 9"
							// finds the separator at 1 in a token of length 4, so 2 decimals and
							// format F2.
							var index = rangeTab[1].IndexOf(Globals.InternalFormatProvider.NumberFormat.NumberDecimalSeparator);
							var decimals = index != -1 ? rangeTab[1].Length - index - 1 : 0;
							NumericFormat = string.Format(Globals.InternalFormatProvider, "F{0}", decimals);

							// Unsigned is tried before signed, so a range with no negative bounds
							// is UInt; "-5 5" fails the uint test and becomes Int.
							if (uint.TryParse(rangeTab[1], out _) && uint.TryParse(rangeTab[2], out _))
							{
								ValueType = SettingValueType.UInt;
								GetScalarProperty("Min").SetValue(rangeTab[1]);
								GetScalarProperty("Max").SetValue(rangeTab[2]);
								GetScalarProperty("Step").SetValue(rangeTab.Length > 3 ? rangeTab[3] : "1");
							}
							else if (int.TryParse(rangeTab[1], out _) && int.TryParse(rangeTab[2], out _))
							{
								ValueType = SettingValueType.Int;
								GetScalarProperty("Min").SetValue(rangeTab[1]);
								GetScalarProperty("Max").SetValue(rangeTab[2]);
								GetScalarProperty("Step").SetValue(rangeTab.Length > 3 ? rangeTab[3] : "1");
							}
							else if (double.TryParse(rangeTab[1], Globals.FloatNumberStyles, Globals.InternalFormatProvider, out _) &&
									double.TryParse(rangeTab[2], Globals.FloatNumberStyles, Globals.InternalFormatProvider, out _))
							{
								ValueType = SettingValueType.Double;
								GetScalarProperty("Min").SetValue(rangeTab[1]);
								GetScalarProperty("Max").SetValue(rangeTab[2]);
								// With no step token, the step is one unit of the last shown
								// decimal: 2 decimals give 10^-2 = 0.01.
								GetScalarProperty("Step").SetValue(rangeTab.Length > 3 ? rangeTab[3] : Math.Pow(10, -decimals).ToString(Globals.InternalFormatProvider));
							}
							else
							{
								// Neither bound is numeric; Min, Max and Step keep their previous
								// values.
								ValueType = SettingValueType.Unknown;
							}
						}
					}
					break;
			}
		}

		/// <summary>
		///     Processes the range property.
		/// </summary>
		/// <param name="property">The property.</param>
		private void ProcessRangeProperty(SettingProperty property)
		{
			// A non-scalar Range property is ignored, leaving RangeType and ValueType unchanged.
			if (property is SettingScalarProperty valueProperty)
			{
				// The first token names the range kind; later tokens hold bounds, a step or enum
				// items.
				var tab = valueProperty.Value.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
				if (tab.Length != 0)
				{
					// Enum.TryParse leaves type at the enum's default when the token is not a
					// member name, and RangeType below is still assigned from it.
					if (Enum.TryParse(tab[0], out VampsetFileParameterRangeType type))
					{
						switch (type)
						{
							case VampsetFileParameterRangeType.NoRange:
								ValueType = SettingValueType.Unknown;
								break;

							case VampsetFileParameterRangeType.STRING:
								ValueType = SettingValueType.Text;
								// Uses the Length property, or 0 when none exists yet, so Length
								// must be added before Range for Max to match the string length.
								// Text gets no Step.
								var lengthProperty = GetScalarProperty("Length")?.GetIntValue() ?? 0;
								AddProperty(new SettingScalarProperty(this, "Min", 0, false));
								AddProperty(new SettingScalarProperty(this, "Max", lengthProperty, false));
								break;

							case VampsetFileParameterRangeType.i8:
								ValueType = SettingValueType.Int;
								// Fixed-width integer kinds get their type's full bounds and a
								// step of 1, written with the internal format provider.
								AddProperty(new SettingScalarProperty(this, "Min", ((sbyte)-128).ToString(Globals.InternalFormatProvider), false));
								AddProperty(new SettingScalarProperty(this, "Max", ((sbyte)127).ToString(Globals.InternalFormatProvider), false));
								AddProperty(new SettingScalarProperty(this, "Step", "1", false));
								break;

							case VampsetFileParameterRangeType.i16:
								ValueType = SettingValueType.Int;
								AddProperty(new SettingScalarProperty(this, "Min", ((short)-32768).ToString(Globals.InternalFormatProvider), false));
								AddProperty(new SettingScalarProperty(this, "Max", ((short)32767).ToString(Globals.InternalFormatProvider), false));
								AddProperty(new SettingScalarProperty(this, "Step", "1", false));
								break;

							case VampsetFileParameterRangeType.i32:
								ValueType = SettingValueType.Int;
								AddProperty(new SettingScalarProperty(this, "Min", int.MinValue.ToString(Globals.InternalFormatProvider), false));
								AddProperty(new SettingScalarProperty(this, "Max", int.MaxValue.ToString(Globals.InternalFormatProvider), false));
								AddProperty(new SettingScalarProperty(this, "Step", "1", false));
								break;

							case VampsetFileParameterRangeType.u8:
								ValueType = SettingValueType.UInt;
								AddProperty(new SettingScalarProperty(this, "Min", ((byte)0).ToString(Globals.InternalFormatProvider), false));
								AddProperty(new SettingScalarProperty(this, "Max", ((byte)255).ToString(Globals.InternalFormatProvider), false));
								AddProperty(new SettingScalarProperty(this, "Step", "1", false));
								break;

							case VampsetFileParameterRangeType.u16:
								ValueType = SettingValueType.UInt;
								AddProperty(new SettingScalarProperty(this, "Min", ((ushort)0).ToString(Globals.InternalFormatProvider), false));
								AddProperty(new SettingScalarProperty(this, "Max", ((ushort)65535).ToString(Globals.InternalFormatProvider), false));
								AddProperty(new SettingScalarProperty(this, "Step", "1", false));
								break;

							case VampsetFileParameterRangeType.u32:
								ValueType = SettingValueType.UInt;
								AddProperty(new SettingScalarProperty(this, "Min", ((uint)0).ToString(Globals.InternalFormatProvider), false));
								AddProperty(new SettingScalarProperty(this, "Max", ((uint)uint.MaxValue).ToString(Globals.InternalFormatProvider), false));
								AddProperty(new SettingScalarProperty(this, "Step", "1", false));
								break;

							case VampsetFileParameterRangeType.i32_1:
								// The _1, _2 and _3 kinds keep full 32-bit bounds but use a step
								// of 0.1, 0.01 or 0.001 with a matching F1, F2 or F3 format, and
								// are typed Double.
								AddProperty(new SettingScalarProperty(this, "Min", int.MinValue.ToString(Globals.InternalFormatProvider), false));
								AddProperty(new SettingScalarProperty(this, "Max", int.MaxValue.ToString(Globals.InternalFormatProvider), false));
								AddProperty(new SettingScalarProperty(this, "Step", "0.1", false));
								NumericFormat = "F1";
								ValueType = SettingValueType.Double;
								break;

							case VampsetFileParameterRangeType.u32_1:
								ValueType = SettingValueType.Double;
								AddProperty(new SettingScalarProperty(this, "Min", ((uint)0).ToString(Globals.InternalFormatProvider), false));
								AddProperty(new SettingScalarProperty(this, "Max", ((uint)uint.MaxValue).ToString(Globals.InternalFormatProvider), false));
								AddProperty(new SettingScalarProperty(this, "Step", "0.1", false));
								NumericFormat = "F1";
								break;

							case VampsetFileParameterRangeType.i32_2:
								ValueType = SettingValueType.Double;
								AddProperty(new SettingScalarProperty(this, "Min", int.MinValue.ToString(Globals.InternalFormatProvider), false));
								AddProperty(new SettingScalarProperty(this, "Max", int.MaxValue.ToString(Globals.InternalFormatProvider), false));
								AddProperty(new SettingScalarProperty(this, "Step", "0.01", false));
								NumericFormat = "F2";
								break;

							case VampsetFileParameterRangeType.u32_2:
								ValueType = SettingValueType.Double;
								AddProperty(new SettingScalarProperty(this, "Min", ((uint)0).ToString(Globals.InternalFormatProvider), false));
								AddProperty(new SettingScalarProperty(this, "Max", ((uint)uint.MaxValue).ToString(Globals.InternalFormatProvider), false));
								AddProperty(new SettingScalarProperty(this, "Step", "0.01", false));
								NumericFormat = "F2";
								break;

							case VampsetFileParameterRangeType.i32_3:
								ValueType = SettingValueType.Double;
								AddProperty(new SettingScalarProperty(this, "Min", int.MinValue.ToString(Globals.InternalFormatProvider), false));
								AddProperty(new SettingScalarProperty(this, "Max", int.MaxValue.ToString(Globals.InternalFormatProvider), false));
								AddProperty(new SettingScalarProperty(this, "Step", "0.001", false));
								NumericFormat = "F3";
								break;

							case VampsetFileParameterRangeType.u32_3:
								ValueType = SettingValueType.Double;
								AddProperty(new SettingScalarProperty(this, "Min", ((uint)0).ToString(Globals.InternalFormatProvider), false));
								AddProperty(new SettingScalarProperty(this, "Max", ((uint)uint.MaxValue).ToString(Globals.InternalFormatProvider), false));
								AddProperty(new SettingScalarProperty(this, "Step", "0.001", false));
								NumericFormat = "F3";
								break;

							case VampsetFileParameterRangeType.ENUM:
							case VampsetFileParameterRangeType.SET:
								// Every ENUM or SET allows multiple selection except parameters
								// named exactly RecLinkAdd or RecLinkDel, which are single-choice
								// Enum.
								var isMultiple = string.Compare(Name, "RecLinkAdd", StringComparison.Ordinal) != 0 &&
												string.Compare(Name, "RecLinkDel", StringComparison.Ordinal) != 0;

								ValueType = isMultiple ? SettingValueType.MultipleSelectionEnum : SettingValueType.Enum;

								// The parser gets the whole raw text, not the split tokens, along
								// with the length of the keyword.
								var items = StringEnumParser.Parse(valueProperty.Value, tab[0].Length);
								var vectorProperty = new SettingVectorProperty(this, "ValueItems", false);
								vectorProperty.Values.AddRange(items);

								// The Count check matters because All is true for an empty list
								// and Max throws on an empty sequence. Example: items "0.5",
								// "1.25" and "3" give 1, 2 and 0 decimals, so the format is F2.
								if (vectorProperty.Values.All(x => double.TryParse(x, Globals.FloatNumberStyles, Globals.InternalFormatProvider, out _)) &&
									vectorProperty.Values.Count > 0)
								{
									var decimals = vectorProperty.Values.Max(x => x.IndexOf(Globals.InternalFormatProvider.NumberFormat.NumberDecimalSeparator) != -1 ? x.Length - x.IndexOf(Globals.InternalFormatProvider.NumberFormat.NumberDecimalSeparator) - 1 : 0);
									NumericFormat = string.Format(Globals.InternalFormatProvider, "F{0}", decimals);
								}

								AddProperty(vectorProperty);
								break;

							case VampsetFileParameterRangeType.RANGE:
								// Fewer than three tokens (keyword, min, max) adds nothing and
								// leaves ValueType as it was.
								if (tab.Length >= 3)
								{
									var index = tab[1].IndexOf(Globals.InternalFormatProvider.NumberFormat.NumberDecimalSeparator);
									// Decimals come from the minimum token only, e.g. "RANGE 0.25
									// 10" gives 2 decimals, F2, Double, and a default step of
									// 0.01.
									var decimals = index != -1 ? tab[1].Length - index - 1 : 0;
									NumericFormat = string.Format(Globals.InternalFormatProvider, "F{0}", decimals);

									if (uint.TryParse(tab[1], out _) && uint.TryParse(tab[2], out _))
									{
										ValueType = SettingValueType.UInt;
										AddProperty(new SettingScalarProperty(this, "Min", tab[1], false));
										AddProperty(new SettingScalarProperty(this, "Max", tab[2], false));
										AddProperty(tab.Length > 3 ? new SettingScalarProperty(this, "Step", tab[3], false) : new SettingScalarProperty(this, "Step", "1", false));
									}
									else if (int.TryParse(tab[1], out _) && int.TryParse(tab[2], out _))
									{
										ValueType = SettingValueType.Int;
										AddProperty(new SettingScalarProperty(this, "Min", tab[1], false));
										AddProperty(new SettingScalarProperty(this, "Max", tab[2], false));
										AddProperty(tab.Length > 3 ? new SettingScalarProperty(this, "Step", tab[3], false) : new SettingScalarProperty(this, "Step", "1", false));
									}
									else if (double.TryParse(tab[1], Globals.FloatNumberStyles, Globals.InternalFormatProvider, out _) &&
											double.TryParse(tab[2], Globals.FloatNumberStyles, Globals.InternalFormatProvider, out _))
									{
										ValueType = SettingValueType.Double;
										AddProperty(new SettingScalarProperty(this, "Min", tab[1], false));
										AddProperty(new SettingScalarProperty(this, "Max", tab[2], false));
										AddProperty(tab.Length > 3 ? new SettingScalarProperty(this, "Step", tab[3], false) : new SettingScalarProperty(this, "Step", Math.Pow(10, -decimals).ToString(Globals.InternalFormatProvider), false));
									}
									else
									{
										ValueType = SettingValueType.Unknown;
									}
								}

								break;
						}
					}

					// Assigned after the switch, so during the nested AddProperty calls above
					// RangeType still holds its previous value.
					RangeType = type;
				}
			}
		}
		
		/// <summary>
		///     Processes the unit property.
		/// </summary>
		/// <param name="property">The property.</param>
		private void ProcessUnitProperty(SettingProperty property)
		{
			if (property is SettingScalarProperty valueProperty)
			{
				// The Unit text is parsed and handed to the base class through SetUnit.
				var unit = UnitParser.Parse(valueProperty.GetValue());
				SetUnit(unit);
			}
		}
	}
}
