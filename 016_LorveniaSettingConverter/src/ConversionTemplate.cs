/*
 * Loads, validates, saves and inspects conversion templates. A template is an XML file with a
 * configuration block, a list of variables, rule sets keyed by setting identifiers and rule sets
 * keyed by matrix identifiers. The full Load first reads the schemaVersion attribute. If a
 * stylesheet chain is registered for that version, it runs the file through the chain into
 * temporary files. It then validates against the given schema while building the model in the
 * order info, variables, setting rules, matrix rules, and stops at the first stage that fails.
 * Errors collect in the inherited error list, which the schema validation callback also feeds, so
 * Errors.Count decides validity after each validated read.
 */
using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Errors;
using Lorvenia.SettingConverter.Interface;
using Lorvenia.SettingConverter.Interface.Errors;
using Lorvenia.SettingConverter.Interface.Progress;
using Lorvenia.SettingConverter.Interface.Rules.FindResults;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Interface.Rules.Units;
using Lorvenia.SettingConverter.Interface.SettingFiles;
using Lorvenia.SettingConverter.Rules;
using Lorvenia.SettingConverter.Rules.Operands;
using Lorvenia.SettingConverter.Rules.Units;
using Lorvenia.SettingConverter.SettingFiles;
using Lorvenia.SettingConverter.SettingFiles.Matrices;
using Lorvenia.SettingConverter.Tools;
using Lorvenia.SettingConverter.Properties;

using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;

namespace Lorvenia.SettingConverter
{
	/// <summary>
	/// A template whose content is info, variables and two kinds of rule sets. Through its base
	/// type it also exposes the variables as settings, and as a validator it gathers errors from
	/// every variable and rule set.
	/// </summary>
	public class ConversionTemplate
		: SettingFile
		, IValidator
	{

		#region Properties

		/// <summary>
		/// Header data read from the configuration element; Clear and both Load overloads replace
		/// this instance rather than reset it.
		/// </summary>
		public ConversionTemplateInfo Info { get; set; }
		/// <summary>
		/// Variables in file order; RefreshVariables mirrors them into the inherited settings map,
		/// where a duplicate identifier is kept only once.
		/// </summary>
		public List<ConversionTemplateVariable> Variables { get; set; }
		/// <summary>
		/// Setting rule sets in file order; Validate and FindItemInRules report positions by index
		/// in this list.
		/// </summary>
		public List<SettingRuleSet> SettingRuleSets { get; set; }
		public List<MatrixRuleSet> MatrixRuleSets { get; set; }

		#endregion Properties

		#region Constructors

		/// <summary>
		/// Starts with an empty path and empty collections so every property is non-null before
		/// loading. The "VARS" code passed to the base is the same text RefreshVariables uses for
		/// its single group.
		/// </summary>
		public ConversionTemplate()
			: base(string.Empty, SettingFileType.Variable,
				  "VARS", "Variables")
		{
			Info = new ConversionTemplateInfo();
			Variables = new List<ConversionTemplateVariable>();
			SettingRuleSets = new List<SettingRuleSet>();
			MatrixRuleSets = new List<MatrixRuleSet>();
		}

		#endregion Constructors

		#region Methods

		/// <summary>
		/// Resets the template content and then the base state; both Load overloads call this, so
		/// content from an earlier load never mixes with the new file.
		/// </summary>
		public override void Clear()
		{
			Info = new ConversionTemplateInfo();
			// The lists are emptied in place, so code holding a reference to one of them sees it
			// become empty rather than keeping the old items.
			Variables.Clear();
			SettingRuleSets.Clear();
			MatrixRuleSets.Clear();
			base.Clear();
		}

		/// <summary>
		/// Collects errors from each variable, then each setting rule set, then each matrix rule
		/// set. Every error keeps its level and has its message wrapped with the item's 1-based
		/// position; for example, an error of the third setting rule set is reported with position
		/// 3. Rule sets are named by their linked setting or matrix display name, or by their
		/// stored full name when no link exists.
		/// </summary>
		public IErrorCollection Validate()
		{
			var errors = new ErrorCollection();

			for (int i = 0; i < Variables.Count; i++)
			{
				// Errors go only into the returned collection; the template's own inherited error
				// list is left untouched by this method.
				foreach (var error in Variables[i].Validate().Errors)
				{
					string message = string.Format(Globals.ErrorMessageFormatProvider, Resources.VariableValidationError,
												   (i + 1), error.Message);
					errors.Add(error.Level, message);
				}
			}
			for (int i = 0; i < SettingRuleSets.Count; i++)
			{
				var ruleSet = SettingRuleSets[i];
				foreach (var error in ruleSet.Validate().Errors)
				{
					string message = string.Format(Globals.ErrorMessageFormatProvider, Resources.SettingRuleSetError,
												   (i + 1),
												   (ruleSet.Setting != null) ? ruleSet.Setting.FullDisplayName : ruleSet.FullName,
												   error.Message);
					errors.Add(error.Level, message);
				}
			}
			for (int i = 0; i < MatrixRuleSets.Count; i++)
			{
				var ruleSet = MatrixRuleSets[i];
				foreach (var error in ruleSet.Validate().Errors)
				{
					string message = string.Format(Globals.ErrorMessageFormatProvider, Resources.MatrixRuleSetError,
												   (i + 1),
												   (ruleSet.Matrix != null) ? ruleSet.Matrix.FullDisplayName : ruleSet.FullName,
												   error.Message);
					errors.Add(error.Level, message);
				}
			}

			return errors;
		}

		/// <summary>
		/// Searches every rule of every subset for the item and returns one result per rule that
		/// mentions it, with zero-based rule set, subset and rule indices plus occurrence counts.
		/// For example, a rule whose condition uses the item twice and whose result does not yields
		/// a result with condition count 2 and result count 0. Setting rules come before matrix
		/// rules, and an item found nowhere yields an empty collection.
		/// </summary>
		public IReadOnlyCollection<ItemIdFindResults> FindItemInRules(IItemId itemId)
		{
			var findResults = new List<ItemIdFindResults>();

			for (int i = 0; i < SettingRuleSets.Count; i++)
			{
				var ruleSet = SettingRuleSets[i];
				for (int subsetNr = 0; subsetNr < ruleSet.RuleSubsets.Count; subsetNr++)
				{
					var subset = ruleSet.RuleSubsets[subsetNr];
					for (int ruleNr = 0; ruleNr < subset.Rules.Count; ruleNr++)
					{
						var rule = subset.Rules[ruleNr];
						// Occurrences in the condition and in the result are counted separately,
						// and a rule is listed when either count is non-zero.
						int conditionCount = ExpressionFactory.GetItemCount(rule.ConditionExpression, itemId);
						int resultCount = ExpressionFactory.GetItemCount(rule.ResultExpression, itemId);
						if ((conditionCount != 0) || (resultCount != 0))
						{
							string ruleSetName = (ruleSet.Setting != null) ? ruleSet.Setting.FullDisplayName : ruleSet.FullName;
							findResults.Add(new ItemIdFindResults(itemId, i, ruleSetName, subsetNr, ruleNr,
																  conditionCount, resultCount));
						}
					}
				}
			}
			// Matrix rules are matched on their condition only; the connection's input and output
			// are not searched, so these results use the constructor without a result count.
			for (int i = 0; i < MatrixRuleSets.Count; i++)
			{
				var ruleSet = MatrixRuleSets[i];
				for (int subsetNr = 0; subsetNr < ruleSet.RuleSubsets.Count; subsetNr++)
				{
					var subset = ruleSet.RuleSubsets[subsetNr];
					for (int ruleNr = 0; ruleNr < subset.Rules.Count; ruleNr++)
					{
						var rule = subset.Rules[ruleNr];
						int conditionCount = ExpressionFactory.GetItemCount(rule.ConditionExpression, itemId);
						if (conditionCount != 0)
						{
							string ruleSetName = (ruleSet.Matrix != null) ? ruleSet.Matrix.FullDisplayName : ruleSet.FullName;
							findResults.Add(new ItemIdFindResults(itemId, i, ruleSetName, subsetNr, ruleNr,
																  conditionCount));
						}
					}
				}
			}

			return findResults;
		}

		/// <summary>
		/// Reports success without reading anything; the content of this type is read by the Load
		/// overloads instead.
		/// </summary>
		protected override bool LoadSettingsInternally()
		{
			return true;
		}

		/// <summary>
		/// Reads only as far as the first template element and parses its schemaVersion attribute.
		/// Returns null when that element or attribute is missing or when reading fails. An
		/// exception goes into a local collection that is only written to the debug log, so callers
		/// see nothing but the null.
		/// </summary>
		public static Version GetSchemaVersion(string filePath)
		{
			Loggers.MethodStartedDebug(nameof(ConversionTemplate), nameof(GetSchemaVersion));
			Loggers.MethodArgumentDebug(nameof(ConversionTemplate), nameof(GetSchemaVersion),
										nameof(filePath), filePath);

			var errors = new ErrorCollection();
			Version version = null;

			try
			{
				using (var reader = System.Xml.XmlReader.Create(filePath))
				{
					// The forward-only reader stops at the first element matching both local name
					// and namespace, so the rest of the file is never read by this method.
					if (reader.ReadToFollowing(ConversionTemplateNames.Template.LocalName, ConversionTemplateNames.Template.NamespaceName))
					{
						string? versionText = reader.GetAttribute("schemaVersion");
						if (versionText != null)
						{
							version = VersionHelper.Parse(versionText);
						}
					}
				}
			}
			catch (Exception ex)
			{
				errors.AddException(Resources.AnExceptionOccurredWhileReadingTheFile, filePath, ex.Message);
			}

			// Both lines are logged whether or not a version was found, with an empty string
			// logged when none was.
			Loggers.Info(Resources.ConversionTemplateProperty, Resources.PropertyFilePath, filePath);
			Loggers.Info(Resources.ConversionTemplateProperty, Resources.PropertyRequiredSchemaVersion,
						 (version != null) ? version.ToString() : string.Empty);

			Loggers.MethodErrorsDebug(nameof(ConversionTemplate), nameof(GetSchemaVersion), errors);
			Loggers.MethodCompletedDebug(nameof(ConversionTemplate), nameof(GetSchemaVersion), errors);

			return version;
		}

		/// <summary>
		/// Clears earlier errors, then validates against the schema file registered for the file's
		/// own schemaVersion. Fails with an error when the version cannot be read or has no
		/// registered schema. Unlike Load, no transformation is tried, so a file whose version only
		/// has stylesheets registered is rejected here.
		/// </summary>
		public bool ValidateAgainstSchema(string filePath)
		{
			bool isValid = true;
			ClearErrors();

			var version = GetSchemaVersion(filePath);
			if (version != null)
			{
				if (ConversionTemplateVersions.Schemas.TryGetValue(version, out string schemaFilePath))
				{
					isValid = ValidateAgainstSchema(filePath, schemaFilePath);
				}
				else
				{
					AddError(Resources.ConversionTemplateErrorSchemaVersionIsNotSupported, version.ToString());
					isValid = false;
				}
			}
			else
			{
				AddError(Resources.ConversionTemplateErrorSchemaVersionIsUndefined);
				isValid = false;
			}

			return isValid;
		}

		/// <summary>
		/// Loads the whole document through a validating reader and discards it; schema problems
		/// arrive through ValidationEventHandler, which adds them to Errors. The result assumes the
		/// caller cleared errors first, because any error already present makes this return false.
		/// </summary>
		private bool ValidateAgainstSchema(string filePath, string schemaFilePath)
		{
			bool isValid = true;

			try
			{
				var ns = ConversionTemplateNames.TargetNamespace;
				var schemaSet = new System.Xml.Schema.XmlSchemaSet();
				schemaSet.Add(ns.NamespaceName, schemaFilePath);

				using (var reader = XmlValidatedReader.GetReader(filePath, schemaSet, ValidationEventHandler))
				{
					// The load is needed only to drive the reader to the end so that every node
					// gets validated.
					System.Xml.Linq.XDocument.Load(reader);
				}

				isValid = (Errors.Count == 0);
			}
			catch (Exception ex)
			{
				AddException(Resources.AnExceptionOccurredWhileReadingTheFile, filePath, ex.Message);
				isValid = false;
			}

			return isValid;
		}

		/// <summary>
		/// Clears errors and content, resolves the schema version, and transforms the file when its
		/// version differs from the current one. It then validates against schemaFilePath while
		/// building info, variables, setting rules and matrix rules in that order. Each stage runs
		/// only if all earlier ones succeeded, and exceptions raised while transforming or reading
		/// become errors and a false result. The completion event, debug logging and a trace dump
		/// run in every case.
		/// </summary>
		public bool Load(string filePath, string schemaFilePath, ISettingFileManager fileManager)
		{
			Loggers.MethodStartedDebug(nameof(ConversionTemplate), nameof(Load));
			Loggers.MethodArgumentDebug(nameof(ConversionTemplate), nameof(Load), nameof(filePath), filePath);
			Loggers.MethodArgumentDebug(nameof(ConversionTemplate), nameof(Load), nameof(schemaFilePath), schemaFilePath);

			var stopwatch = new Stopwatch();
			stopwatch.Start();

			bool isValid = true;
			ClearErrors();
			Clear();
			// FilePath keeps the caller's path for the whole call, while the local filePath may be
			// redirected to temporary transformed copies; comparing the two at the end decides
			// which file to delete.
			FilePath = filePath;

			var version = GetSchemaVersion(filePath);
			if (version != null)
			{
				// A file already at the current version is read as it is, and no temporary file is
				// created.
				if (version != ConversionTemplateVersions.CurrentVersion)
				{
					// The table gives, for this version, the stylesheets to apply in order; a
					// version without an entry is reported as unsupported.
					if (ConversionTemplateVersions.Transformations.TryGetValue(version,
																			   out IEnumerable<string> stylesheets))
					{
						try
						{
							foreach (var stylesheet in stylesheets)
							{
								Loggers.Info(Resources.TransformingConversionTemplateStarted);

								// Each stylesheet writes into a new temporary file and the next
								// one reads from it. With two stylesheets, the source file goes to
								// a first temporary file, that goes to a second, and the second is
								// what gets validated and loaded.
								string transformedFilePath = Path.GetTempFileName();

								Loggers.Info(Resources.ConversionTemplateProperty, "Stylesheet", stylesheet);
								Loggers.Info(Resources.ConversionTemplateProperty, "File", filePath);
								Loggers.Info(Resources.ConversionTemplateProperty, "Transformed File", transformedFilePath);

								var transform = new System.Xml.Xsl.XslCompiledTransform();
								transform.Load(stylesheet);
								transform.Transform(filePath, transformedFilePath);
								filePath = transformedFilePath;

								Loggers.Info(Resources.TransformingConversionTemplateCompleted);
							}
						}
						catch (Exception ex)
						{
							// A failing stylesheet ends the chain; at this point filePath still
							// names the input of the step that failed, which is the file named in
							// the error.
							AddException(Resources.AnExceptionOccurredWhileReadingTheFile, filePath, ex.Message);
							isValid = false;
						}
					}
					else
					{
						AddError(Resources.ConversionTemplateErrorSchemaVersionIsNotSupported, version.ToString());
						isValid = false;
					}
				}
			}
			else
			{
				AddError(Resources.ConversionTemplateErrorSchemaVersionIsUndefined);
				isValid = false;
			}

			if (isValid)
			{
				// Built from the path that is about to be read, which after a transformation is
				// the temporary file rather than FilePath.
				Info = new ConversionTemplateInfo(filePath);

				try
				{
					// The start event is raised only when the version stage succeeded, while the
					// completion event further down is raised in every case.
					OnOperationStageStarted(new OperationStartedEventArgs(Resources.LoadingConversionTemplateStarted, FilePath));

					var ns = ConversionTemplateNames.TargetNamespace;
					var schemaSet = new System.Xml.Schema.XmlSchemaSet();
					// Validation uses the schema file passed by the caller, not the one registered
					// for the file's version, so a transformed file is checked against that
					// schema.
					schemaSet.Add(ns.NamespaceName, schemaFilePath);

					System.Xml.Linq.XDocument xmlDoc;
					using (var reader = XmlValidatedReader.GetReader(filePath, schemaSet, ValidationEventHandler))
					{
						xmlDoc = System.Xml.Linq.XDocument.Load(reader);
					}
					// ValidationEventHandler added any validation messages to Errors during the
					// load, so a single one fails the load before the model is built.
					isValid = (Errors.Count == 0);

					if (isValid)
					{
						// A missing section element yields null here; the variable and rule
						// loaders treat null as an empty section and return true.
						var infoElement = xmlDoc?.Element(ConversionTemplateNames.Template)
									   ?.Element(ConversionTemplateNames.Configuration);
						isValid = Info.Load(infoElement);
						// Info keeps its own errors; they are copied here so callers see them on
						// the template.
						AddErrors(Info);
					}
					if (isValid)
					{
						var variablesElement = xmlDoc?.Element(ConversionTemplateNames.Template)
											?.Element(ConversionTemplateNames.Variables);
						isValid = LoadVariables(ns, variablesElement);
					}
					if (isValid)
					{
						// Setting rules report progress over the first half of the range and
						// matrix rules over the second, each loader setting its step count to its
						// own element count. Variables load before either range is set.
						SetRange(0, 50);

						var settingsElement = xmlDoc?.Element(ConversionTemplateNames.Template)
										   ?.Element(ConversionTemplateNames.Settings);
						isValid = LoadSettingRules(ns, settingsElement, fileManager);
					}
					if (isValid)
					{
						SetRange(50, 100);

						var matricesElement = xmlDoc?.Element(ConversionTemplateNames.Template)
											?.Element(ConversionTemplateNames.Matrices);
						isValid = LoadMatrixRules(ns, matricesElement, fileManager);
					}
				}
				catch (Exception ex)
				{
					AddException(Resources.AnExceptionOccurredWhileReadingTheFile, filePath, ex.Message);
					isValid = false;
				}
			}

			// Deletes the file that was actually read when it differs from FilePath, compared
			// without regard to case. Without a transformation the two are equal, so the caller's
			// own file is left in place. A failed delete is recorded as an error but does not
			// change the result.
			if ((string.Compare(FilePath, filePath, StringComparison.OrdinalIgnoreCase) != 0) && File.Exists(filePath))
			{
				try
				{
					File.Delete(filePath);
				}
				catch (Exception ex)
				{
					AddException(Resources.AnExceptionOccurredWhileDeletingTheFile, filePath, ex.Message);
				}
			}

			OnOperationStageCompleted(new OperationCompletedEventArgs(Resources.LoadingConversionTemplateCompleted, FilePath));

			stopwatch.Stop();

			Loggers.MethodErrorsDebug(nameof(ConversionTemplate), nameof(Load), this);
			Loggers.MethodCompletedDebug(nameof(ConversionTemplate), nameof(Load), isValid);
			Loggers.MethodExecutionTimeDebug(nameof(ConversionTemplate), nameof(Load), stopwatch.Elapsed);

			Log(NLog.LogLevel.Trace);

			return isValid;
		}

		/// <summary>
		/// Reads only the configuration element into Info, with no schema validation, variables or
		/// rules; schemaFilePath is only logged. Returns false when no configuration element is
		/// found or reading fails.
		/// </summary>
		public bool Load(string filePath, string schemaFilePath)
		{
			Loggers.MethodStartedDebug(nameof(ConversionTemplate), nameof(Load));
			Loggers.MethodArgumentDebug(nameof(ConversionTemplate), nameof(Load), nameof(filePath), filePath);
			Loggers.MethodArgumentDebug(nameof(ConversionTemplate), nameof(Load), nameof(schemaFilePath), schemaFilePath);

			var stopwatch = new Stopwatch();
			stopwatch.Start();

			bool isValid = true;
			ClearErrors();
			Clear();
			FilePath = filePath;
			Info = new ConversionTemplateInfo(filePath);

			try
			{
				OnOperationStageStarted(new OperationStartedEventArgs(Resources.LoadingConversionTemplateStarted, FilePath));

				var ns = ConversionTemplateNames.TargetNamespace;

				using (var reader = System.Xml.XmlReader.Create(filePath))
				{
					isValid = reader.ReadToFollowing(ConversionTemplateNames.Configuration.LocalName,
													 ConversionTemplateNames.Configuration.NamespaceName);
					if (isValid)
					{
						// ReadSubtree limits the new document to the configuration element, so the
						// rest of the file is not parsed.
						var infoElement = System.Xml.Linq.XDocument.Load(reader.ReadSubtree()).Root;
						isValid = Info.Load(infoElement);
						AddErrors(Info);
					}
				}
			}
			catch (Exception ex)
			{
				AddException(Resources.AnExceptionOccurredWhileReadingTheFile, filePath, ex.Message);
				isValid = false;
			}
			finally
			{
				// Placing this in finally makes the completion event and logging happen even when
				// an exception was caught above.
				OnOperationStageCompleted(new OperationCompletedEventArgs(Resources.LoadingConversionTemplateCompleted, FilePath));

				stopwatch.Stop();

				Loggers.MethodErrorsDebug(nameof(ConversionTemplate), nameof(Load), this);
				Loggers.MethodCompletedDebug(nameof(ConversionTemplate), nameof(Load), isValid);
				Loggers.MethodExecutionTimeDebug(nameof(ConversionTemplate), nameof(Load), stopwatch.Elapsed);
			}

			return isValid;
		}

		/// <summary>
		/// Writes the current model to filePath with the four sections in the order info,
		/// variables, settings, matrices, stamping the fixed schemaVersion given below. Errors are
		/// cleared first, and a write failure is recorded and returns false. FilePath is updated
		/// before writing, so it changes even when saving fails.
		/// </summary>
		public bool Save(string filePath)
		{
			Loggers.MethodStartedInfo(nameof(ConversionTemplate), nameof(Save));
			Loggers.MethodArgumentDebug(nameof(ConversionTemplate), nameof(Save), nameof(filePath), filePath);

			var stopwatch = new Stopwatch();
			stopwatch.Start();

			bool isValid = true;
			ClearErrors();
			FilePath = filePath;

			try
			{
				var ns = ConversionTemplateNames.TargetNamespace;
				var xsi = (System.Xml.Linq.XNamespace)"http://www.w3.org/2001/XMLSchema-instance";
				// Info serializes itself; variables and rule sets go through the static ToXml
				// overloads further down.
				var infoElement = Info.ToXml();

				var variablesElement = new System.Xml.Linq.XElement(ConversionTemplateNames.Variables);
				foreach (var variable in Variables)
				{
					var element = ToXml(ns, variable);
					variablesElement.Add(element);
				}

				var settingsElement = new System.Xml.Linq.XElement(ConversionTemplateNames.Settings);
				foreach (var ruleSet in SettingRuleSets)
				{
					var element = ToXml(ns, ruleSet);
					settingsElement.Add(element);
				}

				var matricesElement = new System.Xml.Linq.XElement(ConversionTemplateNames.Matrices);
				foreach (var ruleSet in MatrixRuleSets)
				{
					var element = ToXml(ns, ruleSet);
					matricesElement.Add(element);
				}

				// Section elements are written even when empty, and the root declares the target
				// namespace as its default namespace along with the schema-instance prefix and a
				// schemaLocation.
				var templateElement = new System.Xml.Linq.XElement(ConversionTemplateNames.Template,
					new System.Xml.Linq.XAttribute(System.Xml.Linq.XNamespace.Xmlns + "xsi", "http://www.w3.org/2001/XMLSchema-instance"),
					new System.Xml.Linq.XAttribute(System.Xml.Linq.XNamespace.Xmlns + "xsd", "http://www.w3.org/2001/XMLSchema"),
					new System.Xml.Linq.XAttribute("xmlns", ConversionTemplateNames.TargetNamespace.NamespaceName),
					new System.Xml.Linq.XAttribute(xsi + "schemaLocation", ConversionTemplateNames.TargetNamespace.NamespaceName + " ..\\Schemas\\ConversionTemplate.xsd"),
					new System.Xml.Linq.XAttribute("schemaVersion", "1.5"),
					infoElement,
					variablesElement,
					settingsElement,
					matricesElement
				);

				templateElement.Save(filePath);
			}
			catch (Exception ex)
			{
				AddException(Resources.AnExceptionOccurredWhileWritingTheFile, filePath, ex.Message);
				isValid = false;
			}

			stopwatch.Stop();

			Loggers.MethodErrorsInfo(nameof(ConversionTemplate), nameof(Save), this);
			Loggers.MethodCompletedInfo(nameof(ConversionTemplate), nameof(Save), isValid);
			Loggers.MethodExecutionTimeDebug(nameof(ConversionTemplate), nameof(Save), stopwatch.Elapsed);

			return isValid;
		}


		/// <summary>
		/// Every validation message passed to this handler becomes an error on the template
		/// regardless of its severity, which is why Errors.Count == 0 serves as the validation
		/// result.
		/// </summary>
		private void ValidationEventHandler(object? sender, System.Xml.Schema.ValidationEventArgs e)
		{
			AddError(e.Message);
		}


		/// <summary>
		/// Builds a variable tied to this file's prefix but does not add it to Variables; returns
		/// null when no identifier can be made from the name.
		/// </summary>
		public ConversionTemplateVariable? CreateVariable(string name, string notes)
		{
			ConversionTemplateVariable? variable = null;
			var id = ConversionTemplateVariable.CreateIdentifier(name);
			if (id != null)
			{
				variable = new ConversionTemplateVariable(id, FilePrefix, name, notes);
			}

			return variable;
		}


		/// <summary>
		/// Rebuilds the inherited settings map and tree from Variables, placing each variable in
		/// one fresh VARS group under a cleared Root. The map is keyed by the identifier's full
		/// item name and the first variable with a given key wins. Later duplicates are only
		/// logged, so they stay in Variables but are not reachable as settings.
		/// </summary>
		public void RefreshVariables()
		{
			settings.Clear();
			var varsGroup = new SettingGroup("VARS");
			Root.Clear();
			_ = Root.AddGroup(varsGroup);

			foreach (var variable in Variables)
			{
				if (!settings.ContainsKey(variable.Id.ItemFullName))
				{
					// Each variable takes its base display name from the group it is placed in.
					variable.BaseDisplayName = varsGroup.FullDisplayName;
					settings.Add(variable.Id.ItemFullName, variable);
					_ = varsGroup.AddSetting(variable);
				}
				else
				{
					Loggers.Debug("Setting Id '{0}' already exists.", variable.Id);
				}
			}
		}

		/// <summary>
		/// Creates one variable per variable element from its id, name, notes and value, and adds
		/// it to Variables. An ExpressionException from one element records an error and makes the
		/// result false but lets later elements load; other exceptions reach Load's handler. With
		/// no section, nothing is loaded, the result is true and RefreshVariables is not called.
		/// </summary>
		private bool LoadVariables(System.Xml.Linq.XNamespace ns, System.Xml.Linq.XElement? variablesElement)
		{
			bool isValid = true;

			if (variablesElement != null)
			{
				var variableElements = variablesElement.Elements(ConversionTemplateNames.Variable);
				int count = variableElements.Count();
				// One progress step per variable element.
				SetStepCount(count);

				foreach (var variableElement in variableElements)
				{
					PerformStep();

					string? idText = variableElement.Element(ConversionTemplateNames.Id)?.Value;
					string? name = variableElement.Element(ConversionTemplateNames.Name)?.Value;
					// The value element is looked up by its literal local name in the template
					// namespace rather than through ConversionTemplateNames.
					var valueElement = variableElement.Element(ns + "val");
					string? notes = variableElement.Element(ConversionTemplateNames.Notes)?.Value;

					try
					{
						var identifier = ItemId.ParseSettingIdentifier(idText);
						var variable = new ConversionTemplateVariable(identifier, FilePrefix, name, notes);
						var operand = LoadValue(ns, valueElement);
						variable.SetValue(operand);
						Variables.Add(variable);
					}
					catch (ExpressionException ex)
					{
						string message = string.Format(Globals.ErrorMessageFormatProvider, Resources.VariableError, idText, ex.Message);
						string error = string.Format(Globals.ErrorMessageFormatProvider, Resources.ConversionTemplateError, message);
						AddError(error);

						isValid = false;
					}
				}

				// Runs once after the loop, so the settings view includes every variable that
				// loaded, even when others failed.
				RefreshVariables();
			}

			return isValid;
		}


		/// <summary>
		/// Builds one setting rule set per setting element with a parsable identifier and links it
		/// to the setting that fileManager resolves. Elements with invalid identifiers are only
		/// logged at info level, and elements without a rules child are skipped silently, so
		/// neither produces an error. Every other element adds a rule set, even one whose subsets
		/// failed to load.
		/// </summary>
		private bool LoadSettingRules(System.Xml.Linq.XNamespace ns, System.Xml.Linq.XElement? settingsElement,
									  ISettingFileManager fileManager)
		{
			bool isValid = true;

			if (settingsElement != null)
			{
				var settingElements = settingsElement.Elements(ConversionTemplateNames.Setting);
				int count = settingElements.Count();
				SetStepCount(count);

				foreach (var settingElement in settingElements)
				{
					PerformStep();

					string? idText = settingElement.Element(ConversionTemplateNames.Id)?.Value;
					var identifier = ItemId.ParseSettingIdentifier(idText);
					if (identifier != null)
					{
						var setting = fileManager.GetSetting(identifier);
						string? fullNameText = settingElement.Element(ConversionTemplateNames.FullName)?.Value;
						string? notes = settingElement.Element(ConversionTemplateNames.Notes)?.Value;
						var rulesElement = settingElement.Element(ConversionTemplateNames.Rules);
						// Single applies when no policy text is given. Text that Enum.TryParse
						// cannot match leaves the default value of the enum type, since TryParse
						// assigns it on failure. Matching ignores case, so the camel-cased names
						// written by Save parse back.
						var ruleHitPoicy = RuleHitPolicy.Single;
						string? ruleHitPolicyText = rulesElement?.Element(ConversionTemplateNames.RuleHitPolicy)?.Value;
						if (!string.IsNullOrEmpty(ruleHitPolicyText))
						{
							Enum.TryParse(ruleHitPolicyText, true, out ruleHitPoicy);
						}
						// All children of the rules element are walked below, the policy element
						// included, which is why the switch simply skips names it does not know.
						var subsetElements = rulesElement?.Elements();

						if (subsetElements != null)
						{
							// The linked setting's display name takes precedence over the stored
							// full name.
							string? fullName = (setting != null) ? setting.FullDisplayName : fullNameText;
							var ruleSet = new SettingRuleSet(identifier, setting, fullName, ruleHitPoicy, notes, fileManager);
							try
							{
								// A setting the manager does not know is replaced by an empty one
								// built from the identifier and stored name, while a hidden
								// setting is kept. Both cases get the not-found-or-hidden status
								// and still load their rules.
								if (ruleSet.Setting == null)
								{
									Loggers.Debug(string.Format(Globals.ErrorMessageFormatProvider, Resources.SettingErrorSettingWithIdNotFound,
																idText));
									setting = fileManager.GetEmptySetting(identifier, fullNameText);
									ruleSet.Setting = setting;
									ruleSet.Status = SettingRuleSetStatus.SettingNotFoundOrHidden;
								}
								else if (ruleSet.Setting.Hidden)
								{
									Loggers.Debug(string.Format(Globals.ErrorMessageFormatProvider, Resources.SettingErrorSettingWithIdNotFoundOrHidden,
																idText));
									ruleSet.Status = SettingRuleSetStatus.SettingNotFoundOrHidden;
								}

								foreach (var subsetElement in subsetElements)
								{
									SettingRuleSubset? ruleSubset = null;
									// Only rule and ruleTable children become subsets; any other
									// child leaves ruleSubset null and is skipped.
									switch (subsetElement.Name.LocalName)
									{
										case "rule":
											ruleSubset = LoadSettingRuleSubset(ns, subsetElement, fileManager);
											break;
										case "ruleTable":
											ruleSubset = LoadSettingRuleTableSubset(ns, subsetElement, fileManager);
											break;
									}
									if (ruleSubset != null)
									{
										ruleSet.RuleSubsets.Add(ruleSubset);
									}
								}
							}
							catch (ExpressionException ex)
							{
								// The first ExpressionException ends subset loading for this rule
								// set. Subsets loaded before it stay, later ones are not read, and
								// the error is stored on both the rule set and the template.
								ruleSet.Status = SettingRuleSetStatus.Failed;
								string expressionText = string.Format(Globals.ErrorMessageFormatProvider, Resources.SettingErrorInvalidRuleExpression,
																	  setting.ToFormattedString(OperandFormat.Generic), ex.Message);
								string error = string.Format(Globals.ErrorMessageFormatProvider, Resources.ConversionTemplateError, expressionText);
								ruleSet.AddError(error);
								AddError(error);

								isValid = false;
							}

							// Added even after a failure, so the rule set stays in the list with
							// its Failed status and its error.
							SettingRuleSets.Add(ruleSet);
						}
					}
					else
					{
						Loggers.Info(string.Format(Globals.ErrorMessageFormatProvider, Resources.SettingIdentifierIsInvalid, idText));
					}
				}
			}

			return isValid;
		}


		/// <summary>
		/// In a single-rule subset the element itself carries the rule's fields; a rule that cannot
		/// be built is left out, leaving the subset empty.
		/// </summary>
		private SettingRuleSubset LoadSettingRuleSubset(System.Xml.Linq.XNamespace ns, System.Xml.Linq.XElement element,
														ISettingFileManager fileManager)
		{
			var ruleSubset = new SettingRuleSubset(RuleSubsetType.Rule);
			string description = element?.Element(ConversionTemplateNames.RuleSubsetDescription)?.Value ?? string.Empty;
			ruleSubset.Description = description;

			var rule = LoadSettingRule(ns, element, fileManager);
			if (rule != null)
			{
				ruleSubset.Rules.Add(rule);
			}

			return ruleSubset;
		}

		/// <summary>
		/// Reads a table subset whose var children name the column variables in order and whose row
		/// elements each become one rule. A non-empty column id that cannot be parsed throws
		/// ExpressionException, while one the manager cannot resolve is only logged. Empty ids are
		/// kept as empty strings, so they still count as columns in the row check below.
		/// </summary>
		private SettingRuleSubset LoadSettingRuleTableSubset(System.Xml.Linq.XNamespace ns, System.Xml.Linq.XElement element,
															 ISettingFileManager fileManager)
		{
			var ruleSubset = new SettingRuleSubset(RuleSubsetType.RuleTable);
			string description = element?.Element(ConversionTemplateNames.RuleSubsetDescription)?.Value ?? string.Empty;
			ruleSubset.Description = description;
			var variables = element.Elements(ns + "var").ToList();
			foreach (var variableElement in variables)
			{
				string? variableId = variableElement.Value;
				if (!string.IsNullOrEmpty(variableId))
				{
					var identifier = ItemId.ParseSettingIdentifier(variableId);
					if (identifier == null)
					{
						string message = string.Format(Globals.ErrorMessageFormatProvider, Resources.SettingIdentifierIsInvalid,
													   variableId);
						Loggers.Debug(message);
						throw new ExpressionException(ExpressionExceptionType.InvalidItemId, message);
					}
					else
					{
						var setting = fileManager.GetSetting(identifier);
						if (setting == null)
						{
							Loggers.Debug(string.Format(Globals.ErrorMessageFormatProvider, Resources.SettingErrorSettingWithIdNotFound,
														variableId));
						}
					}
				}
				ruleSubset.VariableIds.Add(variableId);
			}

			var tableRows = element.Elements(ConversionTemplateNames.RuleTableRow);
			foreach (var tableRow in tableRows)
			{
				// Each row must contain exactly one subcondition per column, counted at any depth.
				// With three var elements, a row holding two subconditions throws, and the whole
				// rule set is marked Failed.
				if (tableRow.Descendants(ns + "subcondition").Count() != ruleSubset.VariableIds.Count)
				{
					string message = Resources.XmlSchemaValidationException;
					Loggers.Debug(message);
					throw new ExpressionException(ExpressionExceptionType.XmlSchemaValidationException, message);
				}

				var rule = LoadSettingRule(ns, tableRow, fileManager);
				if (rule != null)
				{
					ruleSubset.Rules.Add(rule);
				}
			}

			return ruleSubset;
		}

		/// <summary>
		/// Builds a rule from an element's type, condition, result, result index, comment and
		/// notes. Returns null, so the caller drops the rule, when the type is missing or Unknown
		/// or when either the condition or the result could not be built.
		/// </summary>
		private SettingRule? LoadSettingRule(System.Xml.Linq.XNamespace ns, System.Xml.Linq.XElement element,
											 ISettingFileManager fileManager)
		{
			SettingRule? rule = null;

			var ruleType = RuleType.Unknown;

			string? ruleTypeText = element.Element(ConversionTemplateNames.RuleType)?.Value;
			if (!string.IsNullOrEmpty(ruleTypeText))
			{
				Enum.TryParse(ruleTypeText, true, out ruleType);
			}
			if (ruleType != RuleType.Unknown)
			{
				var conditionElement = element.Element(ConversionTemplateNames.RuleCondition);
				var condition = LoadOperation(ns, conditionElement, fileManager);
				var resultElement = element.Element(ConversionTemplateNames.RuleResult);
				var result = LoadOperation(ns, resultElement, fileManager);
				// The index stays 0 unless the element holds text the factory accepts as an
				// integer.
				int valueIndex = 0;
				string? valueIndexText = element.Element(ConversionTemplateNames.RuleResultIndex)?.Value;
				if (ExpressionFactory.IsInt(valueIndexText))
				{
					valueIndex = ExpressionFactory.ConvertToInt(valueIndexText);
				}
				string? comment = element.Element(ConversionTemplateNames.RuleComment)?.Value;
				string? notes = element.Element(ConversionTemplateNames.RuleNotes)?.Value;

				if ((condition != null) && (result != null))
				{
					// The as casts yield null rather than throwing when an operand is of another
					// type.
					rule = new SettingRule(ruleType, condition as IBoolScalarOperand, result as IScalarOperand,
										   valueIndex, comment, notes);
				}
			}

			return rule;
		}


		/// <summary>
		/// Dispatches on the element's local name. Literal booleans, values, variable references
		/// and units have their own readers, and every other name is treated as an operation whose
		/// children are its operands, which makes reading recursive. A null element gives null.
		/// </summary>
		private IOperand? LoadOperand(System.Xml.Linq.XNamespace ns, System.Xml.Linq.XElement? element,
									  ISettingFileManager fileManager)
		{
			IOperand? operand = null;

			if (element != null)
			{
				switch (element.Name.LocalName)
				{
					case "boolValue":
						string? boolText = element?.Value;
						operand = LoadBoolValue(boolText);
						break;
					case "val":
						operand = LoadValue(ns, element);
						break;
					case "var":
						string? varText = element?.Value;
						operand = LoadVariable(varText, fileManager);
						break;
					case "unit":
						operand = LoadUnit(ns, element);
						break;
					default:
						operand = LoadOperation(ns, element, fileManager);
						break;
				}
			}

			return operand;
		}

		/// <summary>
		/// Empty or missing text yields null instead of calling the factory.
		/// </summary>
		private IOperand? LoadBoolValue(string? valueText)
		{
			IOperand? operand = null;

			if (!string.IsNullOrEmpty(valueText))
			{
				operand = ExpressionFactory.CreateBoolValue(valueText);
			}

			return operand;
		}

		/// <summary>
		/// Reads a value element: the text of its value child plus an optional unit built by
		/// multiplying each baseUnit child into a new Unit. A missing prefix or power falls back to
		/// the BaseUnit defaults, and the symbol is passed for both of the first two constructor
		/// arguments. A missing value child passes null text to the factory.
		/// </summary>
		private IOperand? LoadValue(System.Xml.Linq.XNamespace ns, System.Xml.Linq.XElement? element)
		{
			IOperand? operand = null;

			if (element != null)
			{
				string? valueText = element.Element(ns + "value")?.Value;

				var unit = new Unit();
				var unitElement = element.Element(ns + "unit");
				if (unitElement != null)
				{
					var baseUnitElements = unitElement.Elements(ns + "baseUnit");
					foreach (var baseUnitElement in baseUnitElements)
					{
						string? symbol = baseUnitElement.Element(ns + "symbol")?.Value;
						string? prefixText = baseUnitElement.Element(ns + "prefix")?.Value;
						string? powerText = baseUnitElement.Element(ns + "power")?.Value;

						bool isPredefined = UnitParser.IsSymbolPredefined(symbol);
						int prefix = (!string.IsNullOrEmpty(prefixText)) ? ExpressionFactory.ConvertToInt(prefixText) : BaseUnit.DefaultPrefix;
						int power = (!string.IsNullOrEmpty(powerText)) ? ExpressionFactory.ConvertToInt(powerText) : BaseUnit.DefaultPower;
						BaseUnit baseUnit = new BaseUnit(symbol, symbol, isPredefined, prefix, power);
						unit.Multiply(baseUnit);
					}
				}
				operand = ExpressionFactory.CreateValue(valueText, unit);
			}

			return operand;
		}

		/// <summary>
		/// Resolves a variable reference through the manager first; when the manager gives no
		/// operand, a plain VariableOperand for the identifier is used instead. Empty or unparsable
		/// identifiers give null.
		/// </summary>
		private IOperand? LoadVariable(string? identifier, ISettingFileManager fileManager)
		{
			IOperand? operand = null;

			if (!string.IsNullOrEmpty(identifier))
			{
				var id = ItemId.ParseSettingIdentifier(identifier);
				if (id != null)
				{
					operand = fileManager.GetSettingOperand(id);
					operand ??= new VariableOperand(id);
				}
			}

			return operand;
		}

		/// <summary>
		/// Reads a unit operand. The element passed in is itself the unit element, and the base
		/// units are read from a nested unit child inside it; without that child the operand holds
		/// an empty unit.
		/// </summary>
		private IOperand? LoadUnit(System.Xml.Linq.XNamespace ns, System.Xml.Linq.XElement? element)
		{
			IOperand? operand = null;

			if (element != null)
			{
				var unit = new Unit();
				var unitElement = element.Element(ns + "unit");
				if (unitElement != null)
				{
					var baseUnitElements = unitElement.Elements(ns + "baseUnit");
					foreach (var baseUnitElement in baseUnitElements)
					{
						string? symbol = baseUnitElement.Element(ns + "symbol")?.Value;
						string? prefixText = baseUnitElement.Element(ns + "prefix")?.Value;
						string? powerText = baseUnitElement.Element(ns + "power")?.Value;

						bool isPredefined = UnitParser.IsSymbolPredefined(symbol);
						int prefix = (!string.IsNullOrEmpty(prefixText)) ? ExpressionFactory.ConvertToInt(prefixText) : BaseUnit.DefaultPrefix;
						int power = (!string.IsNullOrEmpty(powerText)) ? ExpressionFactory.ConvertToInt(powerText) : BaseUnit.DefaultPower;
						BaseUnit baseUnit = new BaseUnit(symbol, symbol, isPredefined, prefix, power);
						unit.Multiply(baseUnit);
					}
				}
				operand = ExpressionFactory.CreateUnit(unit);
			}

			return operand;
		}

		/// <summary>
		/// Creates an operation named by the element's local name from all its child elements in
		/// document order. A child that yields no operand is still added as null, which keeps
		/// operand positions, and the factory receives the list as it is. A null element gives
		/// null.
		/// </summary>
		private IOperand? LoadOperation(System.Xml.Linq.XNamespace ns, System.Xml.Linq.XElement? element,
										ISettingFileManager fileManager)
		{
			IOperand? operand = null;

			if (element != null)
			{
				var operandList = new List<IOperand>();

				var operandElements = element.Elements();
				foreach (var operandElement in operandElements)
				{
					var op = LoadOperand(ns, operandElement, fileManager);
					operandList.Add(op);
				}
				operand = ExpressionFactory.CreateOperation(element.Name.LocalName, operandList);
			}

			return operand;
		}


		/// <summary>
		/// Follows LoadSettingRules for matrix elements with three differences. Identifiers are
		/// parsed as matrix identifiers. A missing matrix, or one that does not exist, only sets
		/// the MatrixNotFound status and no replacement is created. The error text formats the
		/// matrix through a null-conditional call.
		/// </summary>
		private bool LoadMatrixRules(System.Xml.Linq.XNamespace ns, System.Xml.Linq.XElement? matricesElement,
									 ISettingFileManager fileManager)
		{
			bool isValid = true;

			if (matricesElement != null)
			{
				var matrixElements = matricesElement.Elements(ConversionTemplateNames.Matrix);
				int count = matrixElements.Count();
				SetStepCount(count);

				foreach (var matrixElement in matrixElements)
				{
					PerformStep();

					string? idText = matrixElement.Element(ConversionTemplateNames.Id)?.Value;
					var identifier = ItemId.ParseMatrixIdentifier(idText);
					if (identifier != null)
					{
						var matrix = fileManager.GetMatrix(identifier);
						string? fullNameText = matrixElement.Element(ConversionTemplateNames.FullName)?.Value;
						string? notes = matrixElement.Element(ConversionTemplateNames.Notes)?.Value;
						var rulesElement = matrixElement.Element(ConversionTemplateNames.Rules);
						var ruleHitPoicy = RuleHitPolicy.Single;
						string? ruleHitPolicyText = rulesElement?.Element(ConversionTemplateNames.RuleHitPolicy)?.Value;
						if (!string.IsNullOrEmpty(ruleHitPolicyText))
						{
							_ = Enum.TryParse(ruleHitPolicyText, true, out ruleHitPoicy);
						}
						var subsetElements = rulesElement?.Elements();

						if (subsetElements != null)
						{
							string? fullName = (matrix != null) ? matrix.FullDisplayName : fullNameText;
							var ruleSet = new MatrixRuleSet(identifier, matrix, fullName, ruleHitPoicy, notes, fileManager);
							try
							{
								if ((ruleSet.Matrix == null) || !ruleSet.Matrix.Exists)
								{
									Loggers.Debug(string.Format(Globals.ErrorMessageFormatProvider, Resources.MatrixErrorMatrixWithIdNotFound,
																idText));
									ruleSet.Status = MatrixRuleSetStatus.MatrixNotFound;
								}

								foreach (var subsetElement in subsetElements)
								{
									MatrixRuleSubset? ruleSubset = null;
									switch (subsetElement.Name.LocalName)
									{
										case "rule":
											ruleSubset = LoadMatrixRuleSubset(ns, subsetElement, fileManager);
											break;
										case "ruleTable":
											ruleSubset = LoadMatrixRuleTableSubset(ns, subsetElement, fileManager);
											break;
									}
									if (ruleSubset != null)
									{
										ruleSet.RuleSubsets.Add(ruleSubset);
									}
								}
							}
							catch (ExpressionException ex)
							{
								ruleSet.Status = MatrixRuleSetStatus.Failed;
								string expressionText = string.Format(Globals.ErrorMessageFormatProvider, Resources.MatrixErrorInvalidRuleExpression,
																	  matrix?.ToFormattedString(OperandFormat.Generic), ex.Message);
								string error = string.Format(Globals.ErrorMessageFormatProvider, Resources.ConversionTemplateError, expressionText);
								ruleSet.AddError(error);
								AddError(error);

								isValid = false;
							}

							MatrixRuleSets.Add(ruleSet);
						}
					}
					else
					{
						Loggers.Info(string.Format(Globals.ErrorMessageFormatProvider, Resources.MatrixIdentifierIsInvalid, idText));
					}
				}
			}

			return isValid;
		}


		private MatrixRuleSubset LoadMatrixRuleSubset(System.Xml.Linq.XNamespace ns, System.Xml.Linq.XElement element,
													  ISettingFileManager fileManager)
		{
			var ruleSubset = new MatrixRuleSubset(RuleSubsetType.Rule);
			string description = element?.Element(ConversionTemplateNames.RuleSubsetDescription)?.Value ?? string.Empty;
			ruleSubset.Description = description;
			var rule = LoadMatrixRule(ns, element, fileManager);
			if (rule != null)
			{
				ruleSubset.Rules.Add(rule);
			}

			return ruleSubset;
		}

		/// <summary>
		/// Uses the same table layout and row check as the setting version; the column ids are
		/// parsed as setting identifiers and looked up as settings.
		/// </summary>
		private MatrixRuleSubset LoadMatrixRuleTableSubset(System.Xml.Linq.XNamespace ns, System.Xml.Linq.XElement element,
														   ISettingFileManager fileManager)
		{
			var ruleSubset = new MatrixRuleSubset(RuleSubsetType.RuleTable);
			string description = element?.Element(ConversionTemplateNames.RuleSubsetDescription)?.Value ?? string.Empty;
			ruleSubset.Description = description;
			var variables = element.Elements(ns + "var").ToList();
			foreach (var variableElement in variables)
			{
				string? variableId = variableElement.Value;
				if (!string.IsNullOrEmpty(variableId))
				{
					var identifier = ItemId.ParseSettingIdentifier(variableId);
					if (identifier == null)
					{
						string message = string.Format(Globals.ErrorMessageFormatProvider, Resources.MatrixIdentifierIsInvalid,
													   variableId);
						Loggers.Debug(message);
						throw new ExpressionException(ExpressionExceptionType.InvalidItemId, message);
					}
					else
					{
						var setting = fileManager.GetSetting(identifier);
						if (setting == null)
						{
							Loggers.Debug(string.Format(Globals.ErrorMessageFormatProvider, Resources.SettingErrorSettingWithIdNotFound,
														variableId));
						}
					}
				}
				ruleSubset.VariableIds.Add(variableId);
			}

			var tableRows = element.Elements(ConversionTemplateNames.RuleTableRow);
			foreach (var tableRow in tableRows)
			{
				// Rows and columns must agree here too; otherwise the whole matrix rule set is
				// marked Failed.
				if (tableRow.Descendants(ns + "subcondition").Count() != ruleSubset.VariableIds.Count)
				{
					string message = Resources.XmlSchemaValidationException;
					Loggers.Debug(message);
					throw new ExpressionException(ExpressionExceptionType.XmlSchemaValidationException, message);
				}

				var rule = LoadMatrixRule(ns, tableRow, fileManager);
				if (rule != null)
				{
					ruleSubset.Rules.Add(rule);
				}
			}

			return ruleSubset;
		}

		/// <summary>
		/// Builds a matrix rule from type, condition and connection plus comment and notes, with no
		/// result index. Returns null when the type is missing or Unknown or when the condition or
		/// connection could not be built.
		/// </summary>
		private MatrixRule? LoadMatrixRule(System.Xml.Linq.XNamespace ns, System.Xml.Linq.XElement element,
										   ISettingFileManager fileManager)
		{
			MatrixRule? rule = null;

			var ruleType = RuleType.Unknown;

			string? ruleTypeText = element.Element(ConversionTemplateNames.RuleType)?.Value;
			if (!string.IsNullOrEmpty(ruleTypeText))
			{
				_ = Enum.TryParse(ruleTypeText, true, out ruleType);
			}
			if (ruleType != RuleType.Unknown)
			{
				var conditionElement = element.Element(ConversionTemplateNames.RuleCondition);
				var condition = LoadOperation(ns, conditionElement, fileManager);
				var connectionElement = element.Element(ConversionTemplateNames.RuleConnection);
				var connection = LoadMatrixConnection(ns, connectionElement, fileManager);
				string? comment = element.Element(ConversionTemplateNames.RuleComment)?.Value;
				string? notes = element.Element(ConversionTemplateNames.RuleNotes)?.Value;

				if ((condition != null) && (connection != null))
				{
					rule = new MatrixRule(ruleType, condition as IBoolScalarOperand, connection, comment, notes);
				}
			}

			return rule;
		}

		/// <summary>
		/// Reads a connection from its input, output and type children. A side that holds a child
		/// element is read as an operand from its first child, and a side holding only text becomes
		/// a value from that text. The connection is created only when both sides are scalar
		/// operands and a type element is present; otherwise null is returned and the rule is
		/// dropped.
		/// </summary>
		private MatrixConnection? LoadMatrixConnection(System.Xml.Linq.XNamespace ns, System.Xml.Linq.XElement element,
													   ISettingFileManager fileManager)
		{
			MatrixConnection? connection = null;

			if (element != null)
			{
				var inputOperand = element.Element(ConversionTemplateNames.RuleConnectionInput);
				var firstInOperand = inputOperand?.Elements().FirstOrDefault();
				var input = (firstInOperand != null)
					? LoadOperand(ns, firstInOperand, fileManager)
					: ExpressionFactory.CreateValue(inputOperand.Value);

				var outputOperand = element.Element(ConversionTemplateNames.RuleConnectionOutput);
				var firstOutOperand = outputOperand?.Elements().FirstOrDefault();
				var output = (firstOutOperand != null)
					? LoadOperand(ns, firstOutOperand, fileManager)
					: ExpressionFactory.CreateValue(outputOperand.Value);

				var connectionType = MatrixConnectionType.Unknown;
				string? connectionTypeText = element.Element(ConversionTemplateNames.RuleConnectionType)?.Value;
				if (!string.IsNullOrEmpty(connectionTypeText))
				{
					// Unparsable text leaves the enum's default value, and the connection is still
					// created, because only the presence of the text is checked.
					Enum.TryParse(connectionTypeText, true, out connectionType);
				}

				if (input is IScalarOperand scalarInput && output is IScalarOperand scalarOutput &&
					(connectionTypeText != null))
				{
					connection = new MatrixConnection(scalarInput, scalarOutput, connectionType);
				}
			}

			return connection;
		}


		/// <summary>
		/// Writes a variable as an element holding its ValueId, name, the operand of its Value
		/// scalar property, and notes. The notes element is omitted when notes are empty, because
		/// XElement ignores null content.
		/// </summary>
		public static System.Xml.Linq.XElement ToXml(System.Xml.Linq.XNamespace ns, ConversionTemplateVariable variable)
		{
			var valueProperty = variable.GetScalarProperty("Value");
			var valueOperandElement = ExpressionFactory.ToXml(ns, valueProperty.Scalar);
			return new System.Xml.Linq.XElement(ConversionTemplateNames.Variable,
				new System.Xml.Linq.XElement(ConversionTemplateNames.Id, variable.ValueId.ToString()),
				new System.Xml.Linq.XElement(ConversionTemplateNames.Name, variable.Name),
				valueOperandElement,
				(!string.IsNullOrEmpty(variable.Notes)) ? new System.Xml.Linq.XElement(ConversionTemplateNames.Notes, variable.Notes) : null
			);
		}

		/// <summary>
		/// Writes a setting rule set: its id, a full name taken from the linked setting when
		/// present, a rules element with the camel-cased hit policy followed by the subsets, and
		/// optional notes. Subsets that produce no element are dropped because null content is
		/// ignored.
		/// </summary>
		public static System.Xml.Linq.XElement ToXml(System.Xml.Linq.XNamespace ns, SettingRuleSet ruleSet)
		{
			var subsetElements = new List<System.Xml.Linq.XElement>();
			foreach (var subset in ruleSet.RuleSubsets)
			{
				var subsetElement = ToXml(ns, subset);
				subsetElements.Add(subsetElement);
			}

			return new System.Xml.Linq.XElement(ConversionTemplateNames.Setting,
				new System.Xml.Linq.XElement(ConversionTemplateNames.Id, ruleSet.Id.ToString()),
				new System.Xml.Linq.XElement(ConversionTemplateNames.FullName,
											 (ruleSet.Setting != null) ? ruleSet.Setting.FullDisplayName : ruleSet.FullName),
				new System.Xml.Linq.XElement(ConversionTemplateNames.Rules,
					new System.Xml.Linq.XElement(ConversionTemplateNames.RuleHitPolicy, ToCamelCase(ruleSet.RuleHitPolicy.ToString())),
					subsetElements),
				(!string.IsNullOrEmpty(ruleSet.Notes)) ? new System.Xml.Linq.XElement(ConversionTemplateNames.Notes, ruleSet.Notes) : null
			);
		}

		/// <summary>
		/// A Rule subset is written from its first rule only, with no table wrapper, and gives null
		/// when it has no rules. Any other subset type is written as a table: var elements in
		/// column order, with empty ids written as empty var elements so the column count survives
		/// reloading, then one row per rule.
		/// </summary>
		public static System.Xml.Linq.XElement? ToXml(System.Xml.Linq.XNamespace ns, SettingRuleSubset ruleSubset)
		{
			System.Xml.Linq.XElement? element = null;

			if (ruleSubset.Type == RuleSubsetType.Rule)
			{
				var rule = ruleSubset.Rules.FirstOrDefault();
				if (rule != null)
				{
					element = new System.Xml.Linq.XElement(ConversionTemplateNames.Rule,
						(!string.IsNullOrEmpty(ruleSubset.Description))
							? new System.Xml.Linq.XElement(
								  ConversionTemplateNames.RuleSubsetDescription, ruleSubset.Description)
							: null,
						new System.Xml.Linq.XElement(ConversionTemplateNames.RuleType, ToCamelCase(rule.Type.ToString())),
						ExpressionFactory.ToXml(ns, rule.ConditionExpression),
						ExpressionFactory.ToXml(ns, rule.ResultExpression),
						new System.Xml.Linq.XElement(ConversionTemplateNames.RuleResultIndex, rule.ValueIndex),
						(!string.IsNullOrEmpty(rule.Comment)) ? new System.Xml.Linq.XElement(ConversionTemplateNames.RuleComment, rule.Comment) : null,
						(!string.IsNullOrEmpty(rule.Notes)) ? new System.Xml.Linq.XElement(ConversionTemplateNames.RuleNotes, rule.Notes) : null
					);
				}
			}
			else
			{
				var variableElements = new List<System.Xml.Linq.XElement>();
				foreach (string varId in ruleSubset.VariableIds)
				{
					var variableElement = (!string.IsNullOrEmpty(varId))
									? new System.Xml.Linq.XElement(ns + "var", varId)
									: new System.Xml.Linq.XElement(ns + "var");
					variableElements.Add(variableElement);
				}

				var ruleRows = new List<System.Xml.Linq.XElement>();
				foreach (var rule in ruleSubset.Rules)
				{
					var row = new System.Xml.Linq.XElement(ConversionTemplateNames.RuleTableRow,
						new System.Xml.Linq.XElement(ConversionTemplateNames.RuleType, ToCamelCase(rule.Type.ToString())),
						ExpressionFactory.ToXml(ns, rule.ConditionExpression),
						ExpressionFactory.ToXml(ns, rule.ResultExpression),
						new System.Xml.Linq.XElement(ConversionTemplateNames.RuleResultIndex, rule.ValueIndex),
						(!string.IsNullOrEmpty(rule.Comment)) ? new System.Xml.Linq.XElement(ConversionTemplateNames.RuleComment, rule.Comment) : null,
						(!string.IsNullOrEmpty(rule.Notes)) ? new System.Xml.Linq.XElement(ConversionTemplateNames.RuleNotes, rule.Notes) : null
					);
					ruleRows.Add(row);
				}

				element = new System.Xml.Linq.XElement(ConversionTemplateNames.RuleTable,
					(!string.IsNullOrEmpty(ruleSubset.Description))
						? new System.Xml.Linq.XElement(
							  ConversionTemplateNames.RuleSubsetDescription, ruleSubset.Description)
						: null,
					variableElements,
					ruleRows
				);
			}

			return element;
		}


		/// <summary>
		/// Same shape as the setting rule set writer, using the matrix's display name and the
		/// matrix subset writer.
		/// </summary>
		public static System.Xml.Linq.XElement ToXml(System.Xml.Linq.XNamespace ns, MatrixRuleSet ruleSet)
		{
			var subsetElements = new List<System.Xml.Linq.XElement>();
			foreach (var subset in ruleSet.RuleSubsets)
			{
				var subsetElement = ToXml(ns, subset);
				subsetElements.Add(subsetElement);
			}

			return new System.Xml.Linq.XElement(ConversionTemplateNames.Matrix,
				new System.Xml.Linq.XElement(ConversionTemplateNames.Id, ruleSet.Id.ToString()),
				new System.Xml.Linq.XElement(ConversionTemplateNames.FullName,
											 (ruleSet.Matrix != null) ? ruleSet.Matrix.FullDisplayName : ruleSet.FullName),
				new System.Xml.Linq.XElement(ConversionTemplateNames.Rules,
					new System.Xml.Linq.XElement(ConversionTemplateNames.RuleHitPolicy, ToCamelCase(ruleSet.RuleHitPolicy.ToString())),
					subsetElements),
				(!string.IsNullOrEmpty(ruleSet.Notes)) ? new System.Xml.Linq.XElement(ConversionTemplateNames.Notes, ruleSet.Notes) : null
			);
		}

		/// <summary>
		/// Matrix rules carry a connection element with input, output and camel-cased type in place
		/// of a result and index. Unlike the setting version, a subset type other than Rule or
		/// RuleTable gives null and is left out of the output.
		/// </summary>
		public static System.Xml.Linq.XElement? ToXml(System.Xml.Linq.XNamespace ns, MatrixRuleSubset ruleSubset)
		{
			System.Xml.Linq.XElement? element = null;

			if (ruleSubset.Type == RuleSubsetType.Rule)
			{
				var rule = ruleSubset.Rules.FirstOrDefault();
				if (rule != null)
				{
					element = new System.Xml.Linq.XElement(ConversionTemplateNames.Rule,
						(!string.IsNullOrEmpty(ruleSubset.Description))
							? new System.Xml.Linq.XElement(
								  ConversionTemplateNames.RuleSubsetDescription, ruleSubset.Description)
							: null,
						new System.Xml.Linq.XElement(ConversionTemplateNames.RuleType, ToCamelCase(rule.Type.ToString())),
						ExpressionFactory.ToXml(ns, rule.ConditionExpression),
						new System.Xml.Linq.XElement(ConversionTemplateNames.RuleConnection,
							new System.Xml.Linq.XElement(ConversionTemplateNames.RuleConnectionInput, ExpressionFactory.ToXml(ns, rule.Connection.InputExpression)),
							new System.Xml.Linq.XElement(ConversionTemplateNames.RuleConnectionOutput, ExpressionFactory.ToXml(ns, rule.Connection.OutputExpression)),
							new System.Xml.Linq.XElement(ConversionTemplateNames.RuleConnectionType, ToCamelCase(rule.Connection.Type.ToString()))
						),
						(!string.IsNullOrEmpty(rule.Comment)) ? new System.Xml.Linq.XElement(ConversionTemplateNames.RuleComment, rule.Comment) : null,
						(!string.IsNullOrEmpty(rule.Notes)) ? new System.Xml.Linq.XElement(ConversionTemplateNames.RuleNotes, rule.Notes) : null
					);
				}
			}
			else if (ruleSubset.Type == RuleSubsetType.RuleTable)
			{
				var variableElements = new List<System.Xml.Linq.XElement>();
				foreach (string varId in ruleSubset.VariableIds)
				{
					var variableElement = (!string.IsNullOrEmpty(varId))
									? new System.Xml.Linq.XElement(ns + "var", varId)
									: new System.Xml.Linq.XElement(ns + "var");
					variableElements.Add(variableElement);
				}

				var ruleRows = new List<System.Xml.Linq.XElement>();
				foreach (var rule in ruleSubset.Rules)
				{
					var row = new System.Xml.Linq.XElement(ConversionTemplateNames.RuleTableRow,
						new System.Xml.Linq.XElement(ConversionTemplateNames.RuleType, ToCamelCase(rule.Type.ToString())),
						ExpressionFactory.ToXml(ns, rule.ConditionExpression),
						new System.Xml.Linq.XElement(ConversionTemplateNames.RuleConnection,
							new System.Xml.Linq.XElement(ConversionTemplateNames.RuleConnectionInput, ExpressionFactory.ToXml(ns, rule.Connection.InputExpression)),
							new System.Xml.Linq.XElement(ConversionTemplateNames.RuleConnectionOutput, ExpressionFactory.ToXml(ns, rule.Connection.OutputExpression)),
							new System.Xml.Linq.XElement(ConversionTemplateNames.RuleConnectionType, ToCamelCase(rule.Connection.Type.ToString()))
						),
						(!string.IsNullOrEmpty(rule.Comment)) ? new System.Xml.Linq.XElement(ConversionTemplateNames.RuleComment, rule.Comment) : null,
						(!string.IsNullOrEmpty(rule.Notes)) ? new System.Xml.Linq.XElement(ConversionTemplateNames.RuleNotes, rule.Notes) : null
					);
					ruleRows.Add(row);
				}

				element = new System.Xml.Linq.XElement(ConversionTemplateNames.RuleTable,
					(!string.IsNullOrEmpty(ruleSubset.Description))
						? new System.Xml.Linq.XElement(
							  ConversionTemplateNames.RuleSubsetDescription, ruleSubset.Description)
						: null,
					variableElements,
					ruleRows
				);
			}

			return element;
		}

		/// <summary>
		/// Lowercases only the first character, so a name such as RuleTable becomes ruleTable; an
		/// empty string or a name already starting in lower case is returned unchanged.
		/// </summary>
		private static string ToCamelCase(string value)
		{
			if (!string.IsNullOrEmpty(value) && char.IsUpper(value[0]))
			{
				value = char.ToLower(value[0]) + value.Substring(1);
			}

			return value;
		}

		/// <summary>
		/// Dumps Info and then every setting and matrix rule set, subset and rule at the given
		/// level, one property per line, with zero-based indices padded to three characters so
		/// nested entries line up.
		/// </summary>
		public void Log(NLog.LogLevel level)
		{
			Info.Log(level);

			Loggers.Log(level, "----");
			Loggers.Log(level, "Conversion template");

			for (int i = 0; i < SettingRuleSets.Count; i++)
			{
				var ruleSet = SettingRuleSets[i];
				Loggers.Log(level, "Setting rule set [{0,3}] : {1} : '{2}'", i, nameof(ruleSet.Id), ruleSet.Id);
				Loggers.Log(level, "Setting rule set [{0,3}] : {1} : '{2}'", i, nameof(ruleSet.FullName), ruleSet.FullName);
				Loggers.Log(level, "Setting rule set [{0,3}] : {1} : '{2}'", i, nameof(ruleSet.RuleHitPolicy), ruleSet.RuleHitPolicy);
				for (int j = 0; j < ruleSet.RuleSubsets.Count; j++)
				{
					var subset = ruleSet.RuleSubsets[j];
					Loggers.Log(level, "Setting rule set [{0,3}] : subset [{1,3}] : {2} : '{3}'", i, j, nameof(subset.Description),
																								  subset.Description);
					Loggers.Log(level, "Setting rule set [{0,3}] : subset [{1,3}] : {2} : '{3}'", i, j, nameof(subset.Type), subset.Type);
					for (int k = 0; k < subset.Rules.Count; k++)
					{
						var rule = subset.Rules[k];
						Loggers.Log(level, "Setting rule set [{0,3}] : subset [{1,3}] : rule [{2,3}] : {3} : '{4}'", i, j, k,
																								nameof(rule.Type), rule.Type);
						Loggers.Log(level, "Setting rule set [{0,3}] : subset [{1,3}] : rule [{2,3}] : {3} : '{4}'", i, j, k,
																								nameof(rule.ConditionExpression),
																								rule.ConditionExpression.ToFormattedString(OperandFormat.Generic));
						Loggers.Log(level, "Setting rule set [{0,3}] : subset [{1,3}] : rule [{2,3}] : {3} : '{4}'", i, j, k,
																								nameof(rule.ResultExpression),
																								rule.ResultExpression.ToFormattedString(OperandFormat.Generic));
						Loggers.Log(level, "Setting rule set [{0,3}] : subset [{1,3}] : rule [{2,3}] : {3} : '{4}'", i, j, k,
																								nameof(rule.ValueIndex), rule.ValueIndex);
						Loggers.Log(level, "Setting rule set [{0,3}] : subset [{1,3}] : rule [{2,3}] : {3} : '{4}'", i, j, k,
																								nameof(rule.Comment), rule.Comment);
						Loggers.Log(level, "Setting rule set [{0,3}] : subset [{1,3}] : rule [{2,3}] : {3} : '{4}'", i, j, k,
																								nameof(rule.Notes), rule.Notes);
					}
				}
				Loggers.Log(level, "Setting rule set [{0,3}] : {1} : '{2}'", i, nameof(ruleSet.Notes), ruleSet.Notes);
			}
			for (int i = 0; i < MatrixRuleSets.Count; i++)
			{
				var ruleSet = MatrixRuleSets[i];
				Loggers.Log(level, "Matrix rule set [{0,3}] : {1} : '{2}'", i, nameof(ruleSet.Id), ruleSet.Id);
				Loggers.Log(level, "Matrix rule set [{0,3}] : {1} : '{2}'", i, nameof(ruleSet.FullName), ruleSet.FullName);
				Loggers.Log(level, "Matrix rule set [{0,3}] : {1} : '{2}'", i, nameof(ruleSet.RuleHitPolicy), ruleSet.RuleHitPolicy);
				for (int j = 0; j < ruleSet.RuleSubsets.Count; j++)
				{
					var subset = ruleSet.RuleSubsets[j];
					Loggers.Log(level, "Matrix rule set [{0,3}] : subset [{1,3}] : {2} : '{3}'", i, j, nameof(subset.Description),
																								  subset.Description);
					Loggers.Log(level, "Matrix rule set [{0,3}] : subset [{1,3}] : {2} : '{3}'", i, j, nameof(subset.Type), subset.Type);
					for (int k = 0; k < subset.Rules.Count; k++)
					{
						var rule = subset.Rules[k];
						Loggers.Log(level, "Matrix rule set [{0,3}] : subset [{1,3}] : rule [{2,3}] : {3} : '{4}'", i, j, k,
																								nameof(rule.Type), rule.Type);
						Loggers.Log(level, "Matrix rule set [{0,3}] : subset [{1,3}] : rule [{2,3}] : {3} : '{4}'", i, j, k,
																								nameof(rule.ConditionExpression),
																								rule.ConditionExpression.ToFormattedString(OperandFormat.Generic));
						// Connection input and output are logged in their default string form,
						// while conditions use the generic formatted string.
						Loggers.Log(level, "Matrix rule set [{0,3}] : subset [{1,3}] : rule [{2,3}] : {3} : '{4}'", i, j, k,
																								nameof(rule.Connection.Input),
																								rule.Connection.Input);
						Loggers.Log(level, "Matrix rule set [{0,3}] : subset [{1,3}] : rule [{2,3}] : {3} : '{4}'", i, j, k,
																								nameof(rule.Connection.Output),
																								rule.Connection.Output);
						Loggers.Log(level, "Matrix rule set [{0,3}] : subset [{1,3}] : rule [{2,3}] : {3} : '{4}'", i, j, k,
																								nameof(rule.Connection.Type), rule.Connection.Type);
						Loggers.Log(level, "Matrix rule set [{0,3}] : subset [{1,3}] : rule [{2,3}] : {3} : '{4}'", i, j, k,
																								nameof(rule.Notes), rule.Notes);
					}
				}
				Loggers.Log(level, "Matrix rule set [{0,3}] : {1} : '{2}'", i, nameof(ruleSet.Notes), ruleSet.Notes);
			}
		}

		#endregion Methods
	}
}
