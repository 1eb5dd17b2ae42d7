/*
 * Builds the content of a conversion report from a converter's setting and matrix rule sets, then
 * hands it to a summary. Generate records the output product and collects setting entries in the
 * first half of the progress range. It then collects matrix entries in the second half and calls
 * Summary.Generate with both lists, returning that result. Each rule becomes one entry row, and a
 * rule set with no rules becomes a single diagnostic row listing the set's error messages. Entries
 * are typed Diagnostic, or Standard|Diagnostic when source and status qualify, and each list is
 * padded to hold at least one entry of each type.
 */
using Lorvenia.SettingConverter.Interface.SettingFiles;
using Lorvenia.SettingConverter.Progress;
using Lorvenia.SettingConverter.Rules;
using Lorvenia.SettingConverter.Rules.Consts;
using Lorvenia.SettingConverter.SettingFiles;
using Lorvenia.SettingConverter.SettingFiles.Matrices;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace Lorvenia.SettingConverter.Reports.ReportContent
{
	/// <summary>
	/// The inherited SetRange, SetStepCount and PerformStep calls drive progress while entries are
	/// gathered.
	/// </summary>
	public class Report : OperationProgress
	{
		public string Product
		{
			get;
			private set;
		}

		/// <summary>
		/// Null until Generate assigns it.
		/// </summary>
		public IEnumerable<SettingReportEntry> SettingEntries
		{
			get;
			private set;
		}

		public IEnumerable<MatrixReportEntry> MatrixEntries
		{
			get;
			private set;
		}

		/// <summary>
		/// Must run before SettingEntries, MatrixEntries and Summary describe this converter. The
		/// order matters: the summary call needs the two lists built just before it.
		/// </summary>
		public bool Generate(Converter converter)
		{
			Product = converter.FileManager.OutputFile.Product;

			// Get setting report entries (50%)
			SetRange(0, 50);
			SettingEntries = GetSettingReportEntries(converter.ConversionTemplate.SettingRuleSets, converter.FileManager);

			// Get matrix report entries (50%)
			SetRange(50, 100);
			MatrixEntries = GetMatrixReportEntries(converter.ConversionTemplate.MatrixRuleSets, converter.FileManager);

			// Runs after both properties are assigned, so the summary receives exactly the entries
			// the properties expose.
			return Summary.Generate(converter, SettingEntries, MatrixEntries);
		}

		/// <summary>
		/// Performs one progress step per rule set. Afterwards a blank entry is appended for each
		/// of the Diagnostic and Standard flags that no collected entry carries. The check masks
		/// bits, so an entry typed Standard|Diagnostic satisfies both. An empty ruleSets input
		/// therefore still yields two blank entries.
		/// </summary>
		private IEnumerable<SettingReportEntry> GetSettingReportEntries(IEnumerable<SettingRuleSet> ruleSets, ISettingFileManager fileManager)
		{
			List<SettingReportEntry> entries = new List<SettingReportEntry>();

			SetStepCount(ruleSets.Count());
			foreach (SettingRuleSet ruleSet in ruleSets)
			{
				PerformStep();

				IEnumerable<SettingReportEntry> ruleSetEntries = GetSettingReportEntries(ruleSet, fileManager);
				entries.AddRange(ruleSetEntries);
			}

			// Add empty entries for diagnostic and standard report types
			if (!entries.Any(x => (x.Type & ReportEntryType.Diagnostic) == ReportEntryType.Diagnostic))
			{
				SettingReportEntry emptyDiagnosticEntry = CreateEmptySettingReportEntry(ReportEntryType.Diagnostic);
				entries.Add(emptyDiagnosticEntry);
			}
			if (!entries.Any(x => (x.Type & ReportEntryType.Standard) == ReportEntryType.Standard))
			{
				SettingReportEntry emptyStandardEntry = CreateEmptySettingReportEntry(ReportEntryType.Standard);
				entries.Add(emptyStandardEntry);
			}

			return entries;
		}

		/// <summary>
		/// Produces the rows for one rule set. Value, ValueBefore and Unit are read from the set's
		/// setting when present; a missing setting, or a property of another kind, leaves the
		/// variable null and its column empty. The unit is filled only when the item source is
		/// Output or Default.
		/// </summary>
		private static IEnumerable<SettingReportEntry> GetSettingReportEntries(SettingRuleSet ruleSet, ISettingFileManager fileManager)
		{
			List<SettingReportEntry> entries = new List<SettingReportEntry>();

			string product = fileManager.GetProduct(ruleSet.Id);
			SettingVectorProperty valueBeforeProperty = ruleSet.Setting?.GetProperty("ValueBefore") as SettingVectorProperty;
			SettingVectorProperty valueProperty = ruleSet.Setting?.GetProperty("Value") as SettingVectorProperty;
			SettingScalarProperty unitProperty = ruleSet.Setting?.GetProperty("Unit") as SettingScalarProperty;
			string unit = unitProperty != null && (ruleSet.Id.ItemSource == SettingFileType.Output || ruleSet.Id.ItemSource == SettingFileType.Default) ? unitProperty.GetValue() : string.Empty;

			int row = 1;
			IEnumerable<SettingRule> rules = ruleSet.GetRules();
			// A set without rules still gets one Diagnostic row with status NotEvaluated. Its
			// result comes from the set status (SettingNotFoundOrHidden, otherwise NotEvaluated),
			// and its message column lists the set's errors one per line.
			if (rules.Count() == 0)
			{
				SettingReportEntryResultType resultType = GetSettingReportEntryResultType(ruleSet.Status, SettingRuleStatus.NotEvaluated, RuleType.Unknown);
				string result = GetSettingReportEntryResult(resultType);
				StringBuilder messages = new StringBuilder();
				foreach (Interface.Errors.IError error in ruleSet.Errors)
				{
					messages.AppendLine(error.Message);
				}
				SettingReportEntry entry = new SettingReportEntry(ReportEntryType.Diagnostic, product, ruleSet.FullName, ruleSet.Id.ToString(),
					resultType, result, string.Empty, string.Empty, string.Empty, string.Empty, string.Empty, string.Empty, string.Empty,
						SettingRuleStatus.NotEvaluated.ToString(), string.Empty, string.Empty, string.Empty, string.Empty, string.Empty, string.Empty, messages.ToString());
				entries.Add(entry);
				return entries;
			}

			foreach (SettingRule rule in rules)
			{
				SettingReportEntryResultType resultType = GetSettingReportEntryResultType(ruleSet.Status, rule.Status, rule.ReportedType);
				string result = GetSettingReportEntryResult(resultType);

				// Values are read at the rule's ValueIndex only for Succeeded or ValueFailed
				// rules; any other status leaves both columns blank.
				string valueBefore = valueBeforeProperty != null && (rule.Status == SettingRuleStatus.Succeeded || rule.Status == SettingRuleStatus.ValueFailed) ? valueBeforeProperty.GetValue(rule.ValueIndex) : string.Empty;
				string value = valueProperty != null && (rule.Status == SettingRuleStatus.Succeeded || rule.Status == SettingRuleStatus.ValueFailed) ? valueProperty.GetValue(rule.ValueIndex) : string.Empty;

				// For Unavailable rules the value column is overwritten with the rule's own
				// formatted value, using the setting's unit and numeric format. That value appears
				// whatever the rule status.
				if (rule.Type == RuleType.Unavailable && ruleSet.Setting != null)
				{
					value = rule.GetFormattedValue(ruleSet.Setting.Unit, ruleSet.Setting.NumericFormat);
				}
				// Like the unit, the value index is shown only for Output and Default sources.
				string ruleValueIndex = ruleSet.Id.ItemSource == SettingFileType.Output || ruleSet.Id.ItemSource == SettingFileType.Default ? rule.ValueIndex.ToString() : string.Empty;

				StringBuilder messageBuilder = new StringBuilder();
				foreach (Interface.Errors.IError error in rule.Errors)
				{
					messageBuilder.AppendLine(error.Message);
				}

				// A row joins the Standard report only when the source is Output, Default or Input
				// and the rule Succeeded, ConditionFailed or ValueFailed. For example, an Input
				// rule with ConditionNotSatisfied is Diagnostic only. Both condition columns put
				// each And/Or subcondition on its own line through the RuleConsts replacements.
				// The row name falls back to the set name when the rule's FullName is null.
				SettingReportEntry entry = new SettingReportEntry(((ruleSet.Id.ItemSource == SettingFileType.Output || ruleSet.Id.ItemSource == SettingFileType.Default || ruleSet.Id.ItemSource == SettingFileType.Input) &&
					(rule.Status == SettingRuleStatus.Succeeded || rule.Status == SettingRuleStatus.ConditionFailed || rule.Status == SettingRuleStatus.ValueFailed)) ? (ReportEntryType.Standard | ReportEntryType.Diagnostic) : ReportEntryType.Diagnostic,
					product, rule.FullName ?? ruleSet.FullName, ruleSet.Id.ToString(), resultType, result, ruleValueIndex,
					valueBefore, value, unit, rule.Comment, row.ToString(), rule.Type.ToString(),
					rule.Status.ToString(), rule.GetConditionExpressionWithFullNames().Replace(RuleConsts.AndSubconditionFormat, RuleConsts.NewLineAndSubconditionFormat).Replace(RuleConsts.OrSubconditionFormat, RuleConsts.NewLineOrSubconditionFormat),
					rule.GetConditionExpressionWithIdentifiers().Replace(RuleConsts.AndSubconditionFormat, RuleConsts.NewLineAndSubconditionFormat).Replace(RuleConsts.OrSubconditionFormat, RuleConsts.NewLineOrSubconditionFormat),
					rule.GetConditionExpressionValue(), rule.GetResultExpressionWithFullNames(), rule.GetResultExpressionWithIdentifiers(), ruleSet.Setting != null ? rule.GetResultExpressionValue(ruleSet.Setting.Unit, ruleSet.Setting.NumericFormat) : string.Empty, messageBuilder.ToString());
				entries.Add(entry);
				// Row numbers start at 1 and restart for each rule set.
				row++;
			}

			return entries;
		}

		/// <summary>
		/// Follows the setting variant's flow: one progress step per set, then a blank Diagnostic
		/// or Standard entry for any flag that no collected entry carries.
		/// </summary>
		private IEnumerable<MatrixReportEntry> GetMatrixReportEntries(IEnumerable<MatrixRuleSet> ruleSets, ISettingFileManager fileManager)
		{
			List<MatrixReportEntry> entries = new List<MatrixReportEntry>();

			SetStepCount(ruleSets.Count());
			foreach (MatrixRuleSet ruleSet in ruleSets)
			{
				PerformStep();

				IEnumerable<MatrixReportEntry> ruleSetEntries = GetMatrixReportEntries(ruleSet, fileManager);
				entries.AddRange(ruleSetEntries);
			}

			// Add empty entries for diagnostic and standard report types
			if (!entries.Any(x => (x.Type & ReportEntryType.Diagnostic) == ReportEntryType.Diagnostic))
			{
				MatrixReportEntry emptyDiagnosticEntry = CreateEmptyMatrixReportEntry(ReportEntryType.Diagnostic);
				entries.Add(emptyDiagnosticEntry);
			}
			if (!entries.Any(x => (x.Type & ReportEntryType.Standard) == ReportEntryType.Standard))
			{
				MatrixReportEntry emptyStandardEntry = CreateEmptyMatrixReportEntry(ReportEntryType.Standard);
				entries.Add(emptyStandardEntry);
			}

			return entries;
		}

		/// <summary>
		/// Matrix rows always use the set's name rather than the rule's. In place of values and
		/// units they carry the connection's input and output names, connection type text, and
		/// input and output expressions.
		/// </summary>
		private static IEnumerable<MatrixReportEntry> GetMatrixReportEntries(MatrixRuleSet ruleSet, ISettingFileManager fileManager)
		{
			List<MatrixReportEntry> entries = new List<MatrixReportEntry>();

			string product = fileManager.GetProduct(ruleSet.Id);

			int row = 1;
			IEnumerable<MatrixRule> rules = ruleSet.GetRules();
			// A set without rules becomes one Diagnostic row listing the set's errors. Its result
			// is MatrixNotFound or NotEvaluated, depending on the set status.
			if (rules.Count() == 0)
			{
				MatrixReportEntryResultType resultType = GetMatrixReportEntryResultType(ruleSet.Status, MatrixRuleStatus.NotEvaluated, RuleType.Unknown);
				string result = GetMatrixReportEntryResult(resultType);
				StringBuilder messages = new StringBuilder();
				foreach (Interface.Errors.IError error in ruleSet.Errors)
				{
					messages.AppendLine(error.Message);
				}
				MatrixReportEntry entry = new MatrixReportEntry(ReportEntryType.Diagnostic, product, ruleSet.FullName, ruleSet.Id.ToString(),
					resultType, result, string.Empty, string.Empty, string.Empty, string.Empty, string.Empty, string.Empty,
						MatrixRuleStatus.NotEvaluated.ToString(), string.Empty, string.Empty, string.Empty, string.Empty, string.Empty, string.Empty,
							string.Empty, string.Empty, string.Empty, messages.ToString());
				entries.Add(entry);
				return entries;
			}

			foreach (MatrixRule rule in rules)
			{
				MatrixReportEntryResultType resultType = GetMatrixReportEntryResultType(ruleSet.Status, rule.Status, rule.ReportedType);
				string result = GetMatrixReportEntryResult(resultType);
				string connectionType = MatrixConnection.GetConnectionTypeText(rule.Connection.Type);

				StringBuilder messageBuilder = new StringBuilder();
				foreach (Interface.Errors.IError error in rule.Errors)
				{
					messageBuilder.AppendLine(error.Message);
				}

				// A Standard row needs an Output, Default or Input source and a Succeeded,
				// ConditionFailed, ConnectionFailed or UnsupportedConnectionType status. Other
				// failures, such as InputFailed or OutputFailed, stay Diagnostic only.
				MatrixReportEntry entry = new MatrixReportEntry(((ruleSet.Id.ItemSource == SettingFileType.Output || ruleSet.Id.ItemSource == SettingFileType.Default || ruleSet.Id.ItemSource == SettingFileType.Input) &&
					(rule.Status == MatrixRuleStatus.Succeeded || rule.Status == MatrixRuleStatus.ConditionFailed || rule.Status == MatrixRuleStatus.ConnectionFailed || rule.Status == MatrixRuleStatus.UnsupportedConnectionType)) ? (ReportEntryType.Standard | ReportEntryType.Diagnostic) : ReportEntryType.Diagnostic,
						product, ruleSet.FullName, ruleSet.Id.ToString(), resultType, result, rule.Connection.InputTranslatedName,
						rule.Connection.OutputTranslatedName, connectionType, rule.Comment, row.ToString(), rule.Type.ToString(),
							rule.Status.ToString(), rule.GetConditionExpressionWithFullNames().Replace(RuleConsts.AndSubconditionFormat, RuleConsts.NewLineAndSubconditionFormat).Replace(RuleConsts.OrSubconditionFormat, RuleConsts.NewLineOrSubconditionFormat),
							rule.GetConditionExpressionWithIdentifiers().Replace(RuleConsts.AndSubconditionFormat, RuleConsts.NewLineAndSubconditionFormat).Replace(RuleConsts.OrSubconditionFormat, RuleConsts.NewLineOrSubconditionFormat), rule.GetConditionExpressionValue(),
								rule.Connection.GetInputExpressionWithFullNames(), rule.Connection.GetInputExpressionWithIdentifiers(), rule.Connection.Input,
								rule.Connection.GetOutputExpressionWithFullNames(), rule.Connection.GetOutputExpressionWithIdentifiers(), rule.Connection.Output, messageBuilder.ToString());
				entries.Add(entry);
				row++;
			}

			return entries;
		}

		#region Empty entries

		/// <summary>
		/// Placeholder that pads the entry lists: every text column is empty, the result type is
		/// Unknown and the status text is NotEvaluated.
		/// </summary>
		public static SettingReportEntry CreateEmptySettingReportEntry(ReportEntryType entryType)
		{
			return new SettingReportEntry(entryType, string.Empty,
						string.Empty, string.Empty, SettingReportEntryResultType.Unknown, string.Empty, string.Empty,
							string.Empty, string.Empty, string.Empty, string.Empty, string.Empty, string.Empty,
								SettingRuleStatus.NotEvaluated.ToString(), string.Empty, string.Empty, string.Empty, string.Empty,
									string.Empty, string.Empty, string.Empty);
		}

		public static MatrixReportEntry CreateEmptyMatrixReportEntry(ReportEntryType entryType)
		{
			return new MatrixReportEntry(entryType, string.Empty, string.Empty,
						string.Empty, MatrixReportEntryResultType.Unknown, string.Empty, string.Empty,
							string.Empty, string.Empty, string.Empty, string.Empty, string.Empty,
								MatrixRuleStatus.NotEvaluated.ToString(), string.Empty, string.Empty, string.Empty, string.Empty,
									string.Empty, string.Empty, string.Empty, string.Empty, string.Empty, string.Empty);
		}

		/// <summary>
		/// The rule status decides first, and the rule type matters only for Succeeded rules. The
		/// set status is consulted only for NotEvaluated or unlisted rule statuses. For example,
		/// (any set status, Succeeded, Recommended) gives Recommended, while
		/// (SettingNotFoundOrHidden, NotEvaluated, Unknown) gives SettingNotFoundOrHidden. Missing
		/// condition or value items count as ConditionNotSatisfied, not Failed.
		/// </summary>
		public static SettingReportEntryResultType GetSettingReportEntryResultType(SettingRuleSetStatus status, SettingRuleStatus ruleStatus, RuleType ruleType)
		{
			switch (ruleStatus)
			{
				case SettingRuleStatus.ConditionNotSatisfied:
				case SettingRuleStatus.ConditionItemNotFoundOrHidden:
				case SettingRuleStatus.ValueItemNotFoundOrHidden:
					return SettingReportEntryResultType.ConditionNotSatisfied;
				case SettingRuleStatus.ConditionFailed:
				case SettingRuleStatus.ValueFailed:
					return SettingReportEntryResultType.Failed;
				case SettingRuleStatus.Succeeded:
					switch (ruleType)
					{
						case RuleType.Strict:
							return SettingReportEntryResultType.Strict;
						case RuleType.Recommended:
							return SettingReportEntryResultType.Recommended;
						case RuleType.Manual:
							return SettingReportEntryResultType.Manual;
						case RuleType.Unavailable:
							return SettingReportEntryResultType.Unavailable;
						case RuleType.Unknown:
						default:
							return SettingReportEntryResultType.Unknown;
					}
				case SettingRuleStatus.SettingNotFound:
					return SettingReportEntryResultType.SettingNotFoundOrHidden;
				case SettingRuleStatus.NotEvaluated:
				default:
					if (status == SettingRuleSetStatus.SettingNotFoundOrHidden)
						return SettingReportEntryResultType.SettingNotFoundOrHidden;
					else
						return SettingReportEntryResultType.NotEvaluated;
			}
		}

		/// <summary>
		/// Turns a result type into its resource text. Strict maps to the converted-setting text
		/// and Manual to the follow-recommendation text. Unlisted values fall back to the
		/// not-evaluated text.
		/// </summary>
		public static string GetSettingReportEntryResult(SettingReportEntryResultType resultType)
		{
			switch (resultType)
			{
				case SettingReportEntryResultType.ConditionNotSatisfied:
					return Properties.Resources.ConversionStatusConditionNotSatisfied;
				case SettingReportEntryResultType.Failed:
					return Properties.Resources.ConversionStatusFailed;
				case SettingReportEntryResultType.Strict:
					return Properties.Resources.ConversionStatusConvertedSetting;
				case SettingReportEntryResultType.Recommended:
					return Properties.Resources.ConversionStatusRecommendedSetting;
				case SettingReportEntryResultType.Manual:
					return Properties.Resources.ConversionStatusFollowRecommendation;
				case SettingReportEntryResultType.Unavailable:
					return Properties.Resources.ConversionStatusNonConvertibleSetting;
				case SettingReportEntryResultType.Unknown:
					return Properties.Resources.ConversionStatusUnknown;
				case SettingReportEntryResultType.SettingNotFoundOrHidden:
					return Properties.Resources.ConversionStatusSettingNotFoundOrHidden;
				case SettingReportEntryResultType.NotEvaluated:
				default:
					return Properties.Resources.ConversionStatusNotEvaluated;
			}
		}

		/// <summary>
		/// Matrix counterpart of the setting mapping. Missing condition, input or output items, and
		/// a missing input or output, count as ConditionNotSatisfied. Input, output or connection
		/// failures and unsupported connection types count as Failed. MatrixNotFound comes from the
		/// rule status, or from the set status when the rule is NotEvaluated.
		/// </summary>
		public static MatrixReportEntryResultType GetMatrixReportEntryResultType(MatrixRuleSetStatus status, MatrixRuleStatus ruleStatus, RuleType ruleType)
		{
			switch (ruleStatus)
			{
				case MatrixRuleStatus.ConditionNotSatisfied:
				
				case MatrixRuleStatus.ConditionItemNotFoundOrHidden:
				case MatrixRuleStatus.InputItemNotFoundOrHidden:
				case MatrixRuleStatus.InputNotFound:
				case MatrixRuleStatus.OutputItemNotFoundOrHidden:
				case MatrixRuleStatus.OutputNotFound:
					return MatrixReportEntryResultType.ConditionNotSatisfied;
				case MatrixRuleStatus.ConditionFailed:				
				case MatrixRuleStatus.InputFailed:
				case MatrixRuleStatus.OutputFailed:
				case MatrixRuleStatus.ConnectionFailed:
				case MatrixRuleStatus.UnsupportedConnectionType:
					return MatrixReportEntryResultType.Failed;
				case MatrixRuleStatus.Succeeded:
					switch (ruleType)
					{
						case RuleType.Strict:
							return MatrixReportEntryResultType.Strict;
						case RuleType.Recommended:
							return MatrixReportEntryResultType.Recommended;
						case RuleType.Manual:
							return MatrixReportEntryResultType.Manual;
						case RuleType.Unavailable:
							return MatrixReportEntryResultType.Unavailable;
						case RuleType.Unknown:
						default:
							return MatrixReportEntryResultType.Unknown;
					}
				case MatrixRuleStatus.MatrixNotFound:
					return MatrixReportEntryResultType.MatrixNotFound;
				case MatrixRuleStatus.NotEvaluated:
				default:
					if (status == MatrixRuleSetStatus.MatrixNotFound)
						return MatrixReportEntryResultType.MatrixNotFound;
					else
						return MatrixReportEntryResultType.NotEvaluated;
			}
		}

		/// <summary>
		/// Uses the same texts as the setting mapping, plus a matrix-not-found text.
		/// </summary>
		public static string GetMatrixReportEntryResult(MatrixReportEntryResultType resultType)
		{
			switch (resultType)
			{
				case MatrixReportEntryResultType.ConditionNotSatisfied:
					return Properties.Resources.ConversionStatusConditionNotSatisfied;
				case MatrixReportEntryResultType.Failed:
					return Properties.Resources.ConversionStatusFailed;
				case MatrixReportEntryResultType.Strict:
					return Properties.Resources.ConversionStatusConvertedSetting;
				case MatrixReportEntryResultType.Recommended:
					return Properties.Resources.ConversionStatusRecommendedSetting;
				case MatrixReportEntryResultType.Manual:
					return Properties.Resources.ConversionStatusFollowRecommendation;
				case MatrixReportEntryResultType.Unavailable:
					return Properties.Resources.ConversionStatusNonConvertibleSetting;
				case MatrixReportEntryResultType.Unknown:
					return Properties.Resources.ConversionStatusUnknown;
				case MatrixReportEntryResultType.MatrixNotFound:
					return Properties.Resources.ConversionStatusMatrixNotFound;
				case MatrixReportEntryResultType.NotEvaluated:
				default:
					return Properties.Resources.ConversionStatusNotEvaluated;
			}
		}

		#endregion Empty entries

		#region Report summary

		/// <summary>
		/// Created once per Report instance; Generate's final call passes it both entry lists.
		/// </summary>
		public ReportSummary Summary { get; } = new ReportSummary();

		#endregion Report summary
	}
}
