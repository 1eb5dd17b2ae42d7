/*
 * Builds an Excel report by copying a template workbook and filling the copy in place with the
 * Open XML SDK. Write first reads the Normal style's font and each cell format's wrap flag into an
 * ExcelReportTemplate, which AppendCell later uses to style cells and size row heights.
 * Shared-string cells are turned into inline strings with the product name substituted. Then the
 * setting sheet and the matrix sheet each have their table's sample row replaced by one row per
 * report entry of the chosen type. Last, placeholder cells on the first sheet are filled from the
 * report summary. Each stage runs only if the earlier ones succeeded, and the workbook is saved
 * only when all of them did.
 */
namespace Lorvenia.SettingConverter.Reports
{
	using DocumentFormat.OpenXml.Packaging;
	using DocumentFormat.OpenXml.Spreadsheet;
	using Excel;
	using ReportContent;
	using Rules;
	using System.Linq;
	using System.Text.RegularExpressions;

	/// <summary>
	/// Writes one report for a single ReportEntryType. That type filters which setting and matrix
	/// entries are written and, when it equals Diagnostic, selects the wider column layout.
	/// </summary>
	internal class XlsxReportFile : ReportFile
	{
		ReportEntryType reportEntryType;
		
		public XlsxReportFile(Report report, ReportEntryType reportEntryType) : base(report)
		{
			this.reportEntryType = reportEntryType;
		}
		
		/// <summary>
		/// Returns true only when the template copy, every fill stage and the save all succeed.
		/// Errors and exceptions are recorded through the base class rather than thrown. The
		/// template is copied to filePath and all edits are then made to that copy.
		/// </summary>
		public bool Write(string filePath, string templateFilePath)
		{
			try
			{
				// Overwrite is allowed, so an earlier report at the same path is replaced. If the
				// copy fails, nothing has been opened and the method returns at once.
				System.IO.File.Copy(templateFilePath, filePath, true);
			}
			catch (System.Exception exception)
			{
				this.AddException(Properties.Resources.AnExceptionOccurredWhileWritingTheFile, new[] { filePath, exception.Message });
				return false;
			}
			bool success = true;
			try
			{
				using (SpreadsheetDocument spreadsheetDocument = SpreadsheetDocument.Open(filePath, true))
				{
					WorkbookPart workbookPart = spreadsheetDocument.WorkbookPart;
					string fontName = null;
					string fontSize = null;
					Stylesheet styleSheet = workbookPart.WorkbookStylesPart.Stylesheet;
					// The font comes from the built-in Normal cell style. Its FormatId selects a
					// CellFormat, whose FontId is a zero-based position among the Font elements,
					// so a FontId of 2 picks the third Font reached by Skip.
					var normalStyle = styleSheet.Descendants<CellStyle>().FirstOrDefault((CellStyle x) => x.Name == "Normal");
					if (normalStyle != null)
					{
						var normalCellFormat = styleSheet.Descendants<CellFormat>().FirstOrDefault((CellFormat x) => x.FormatId == normalStyle.FormatId);
						if (normalCellFormat != null)
						{
							var formatFontId = normalCellFormat.FontId;
							if (formatFontId != null && formatFontId.HasValue)
							{
								var normalFont = styleSheet.Descendants<Font>().Skip((int)formatFontId.Value).FirstOrDefault();
								if (normalFont != null)
								{
									fontName = (string)normalFont.FontName.Val;
									fontSize = normalFont.FontSize.Val;
								}
							}
						}
					}
					// Without both a font name and a size the template cannot measure text, so the
					// write stops here with an error.
					if (string.IsNullOrEmpty(fontName) || string.IsNullOrEmpty(fontSize))
					{
						this.AddError(Properties.Resources.AnExceptionOccurredWhileReadingTheFile, new[] { filePath, Properties.Resources.ExcelErrorCannotReadFontData });
						return false;
					}
					var reportTemplate = new ExcelReportTemplate(fontName, fontSize);
					uint formatId = 0;
					// Keys start at 0 while the first CellFormat element is skipped, so key n
					// holds the WrapText flag of element n+1 in document order. A missing
					// Alignment or WrapText counts as no wrapping.
					foreach (var cellFormat in styleSheet.Descendants<CellFormat>().Skip(1))
					{
						var wrapText = cellFormat?.Alignment?.WrapText?.Value ?? false;
						reportTemplate.Formats.Add(formatId++, new ExcelCellFormat(wrapText));
					}
					// Replacing each shared-string cell with an inline string lets its text change
					// per cell without touching the shared table. It is also what lets the
					// InlineString check on the first sheet, further down, find the summary
					// placeholders.
					var sharedStringTable = workbookPart.SharedStringTablePart.SharedStringTable;
					foreach (var worksheetPart in workbookPart.WorksheetParts)
					{
						foreach (var cell in worksheetPart.Worksheet.Descendants<Cell>())
						{
							// The value of a shared-string cell is an index into the shared string
							// table; cells whose value does not parse as an integer are left as
							// they are.
							if (cell.DataType != null && cell.DataType.Value == CellValues.SharedString && int.TryParse(cell.CellValue.Text, out int index))
							{
								var text = sharedStringTable.ElementAt(index).InnerText;
								text = text.Replace("P3/P5", this.report.Product);
								cell.RemoveAllChildren();
								cell.DataType = CellValues.InlineString;
								cell.Append(new InlineString(new Text(text)));
							}
						}
					}
					// The template must have exactly four sheets: position 1 takes setting
					// entries, position 2 matrix entries and position 0 the summary. Any other
					// count is treated as invalid data.
					if (workbookPart.Workbook.Sheets.Count() == 4)
					{
						var sheet1 = workbookPart.Workbook.Sheets.ElementAt(1) as Sheet;
						if (sheet1 != null)
						{
							var entries = this.report.SettingEntries.Where(x => x.Type.HasFlag(this.reportEntryType));
							// Progress for this sheet runs over 0 to 50 with one step per entry,
							// and the matrix sheet below continues over 50 to 100.
							this.SetRange(0, 50);
							this.SetStepCount(entries.Count());
							var worksheetPart = workbookPart.GetPartById(sheet1.Id.Value) as WorksheetPart;
							if (worksheetPart != null)
							{
								// The template is reset before each sheet, then reloaded with that
								// sheet's default row height and the width of every column covered
								// by each Column element's Min to Max span.
								reportTemplate.Reset();
								var defaultRowHeight = worksheetPart.Worksheet.GetFirstChild<SheetFormatProperties>().DefaultRowHeight;
								if (defaultRowHeight.HasValue)
								{
									reportTemplate.RowHeight = defaultRowHeight.Value;
								}
								foreach (var column in worksheetPart.Worksheet.Descendants<DocumentFormat.OpenXml.Spreadsheet.Column>())
								{
									for (var columnIndex = column.Min.Value; columnIndex <= column.Max.Value; columnIndex++)
									{
										reportTemplate.Columns.Add(columnIndex, new ExcelColumn(column.Width.Value));
									}
								}
								var tableDefinitionPart = worksheetPart.TableDefinitionParts.FirstOrDefault();
								if (tableDefinitionPart != null)
								{
									var sheetData = worksheetPart.Worksheet.GetFirstChild<SheetData>();
									var table = tableDefinitionPart.Table;
									foreach (var tableColumn in table.TableColumns.Descendants<TableColumn>())
									{
										// Table header names get the same product substitution as
										// the cell text above, so the table definition and the
										// header cells keep matching text.
										tableColumn.Name = ((string)tableColumn.Name).Replace("P3/P5", this.report.Product);
									}
									var tableReference = ExcelCellRangeReference.Parse(table.Reference);
									if (tableReference != null)
									{
										// The table's last template row is a sample row. Each of
										// its cells records its style index for its column, or 0
										// when none is set. The row is then removed so that new
										// rows start right under the header.
										var lastRow = sheetData.Descendants<Row>().Where(x => x.RowIndex.Value == tableReference.Last.RowIndex).FirstOrDefault();
										if (lastRow != null)
										{
											foreach (Cell cell in lastRow)
											{
												var cellReference = ExcelCellRangeReference.Parse(cell.CellReference.Value);
												if (cellReference != null)
												{
													var styleIndex = (uint)(cell.StyleIndex.HasValue ? cell.StyleIndex.Value : 0);
													reportTemplate.Styles.Add(cellReference.First.ColumnIndex, styleIndex);
												}
											}
											lastRow.Remove();
										}
										// New rows take indexes from First.RowIndex + 1 onward.
										// For a table spanning rows 1 to 2 with three entries,
										// sample row 2 is removed and rows 2, 3 and 4 are written.
										// With no entries rowIndex stays 1, and the table is cut
										// back to its header row.
										uint rowIndex = tableReference.First.RowIndex;
										uint orderNumber = 1;
										uint ruleNumber = 1;
										// The Diagnostic layout numbers every row but gives a rule
										// number only to Standard entries. For entries Standard,
										// other, Standard, the first two columns read 1/1, 2/empty
										// and 3/2.
										if (this.reportEntryType == ReportEntryType.Diagnostic)
										{
											foreach (var entry in entries)
											{
												this.PerformStep();
												var row = new Row()
												{
													RowIndex = ++rowIndex
												};
												uint columnIndex = tableReference.First.ColumnIndex;
												// The bool argument allows a value to be stored as a
												// number; columns passed false always stay text.
												AppendCell(row, columnIndex++, reportTemplate, true, orderNumber.ToString());
												AppendCell(row, columnIndex++, reportTemplate, true, entry.Type.HasFlag(ReportEntryType.Standard) ? ruleNumber.ToString() : string.Empty);
												AppendCell(row, columnIndex++, reportTemplate, false, entry.Product);
												AppendCell(row, columnIndex++, reportTemplate, false, entry.SettingFullName);
												AppendCell(row, columnIndex++, reportTemplate, false, entry.SettingId);
												AppendCell(row, columnIndex++, reportTemplate, false, entry.Result);
												AppendCell(row, columnIndex++, reportTemplate, true, entry.ValueIndex);
												AppendCell(row, columnIndex++, reportTemplate, true, entry.ValueBefore);
												AppendCell(row, columnIndex++, reportTemplate, true, entry.Value);
												AppendCell(row, columnIndex++, reportTemplate, false, entry.Unit);
												AppendCell(row, columnIndex++, reportTemplate, true, entry.RuleIndex);
												AppendCell(row, columnIndex++, reportTemplate, false, entry.RuleType);
												AppendCell(row, columnIndex++, reportTemplate, false, entry.RuleStatus);
												AppendCell(row, columnIndex++, reportTemplate, false, entry.ConditionExpressionWithFullNames);
												AppendCell(row, columnIndex++, reportTemplate, false, entry.ConditionExpressionWithIdentifiers);
												AppendCell(row, columnIndex++, reportTemplate, false, entry.ConditionExpressionValue);
												AppendCell(row, columnIndex++, reportTemplate, false, entry.ResultExpressionWithFullNames);
												AppendCell(row, columnIndex++, reportTemplate, false, entry.ResultExpressionWithIdentifiers);
												AppendCell(row, columnIndex++, reportTemplate, true, entry.ResultExpressionValue);
												AppendCell(row, columnIndex++, reportTemplate, false, entry.Errors);
												AppendCell(row, columnIndex++, reportTemplate, false, entry.Comment);
												sheetData.AppendChild(row);
												orderNumber++;
												if (entry.Type.HasFlag(ReportEntryType.Standard))
												{
													ruleNumber++;
												}
											}
										}
										else
										{
											// The other layouts number every row consecutively
											// with the rule number and write fewer columns.
											foreach (var entry in entries)
											{
												this.PerformStep();
												var row = new Row()
												{
													RowIndex = ++rowIndex
												};
												uint columnIndex = tableReference.First.ColumnIndex;
												AppendCell(row, columnIndex++, reportTemplate, true, ruleNumber.ToString());
												AppendCell(row, columnIndex++, reportTemplate, false, entry.Product);
												AppendCell(row, columnIndex++, reportTemplate, false, entry.SettingFullName);
												AppendCell(row, columnIndex++, reportTemplate, false, entry.Result);
												AppendCell(row, columnIndex++, reportTemplate, true, entry.Value);
												AppendCell(row, columnIndex++, reportTemplate, false, entry.Unit);
												// A null value makes AppendCell add nothing, so this
												// column has no cell in any row.
												AppendCell(row, columnIndex++, reportTemplate, false, null);
												// Errors take the place of the comment whenever they
												// are not empty.
												AppendCell(row, columnIndex++, reportTemplate, false, !string.IsNullOrEmpty(entry.Errors) ? entry.Errors : entry.Comment);
												sheetData.AppendChild(row);
												ruleNumber++;
											}
										}
										// The table range, its auto filter, the sheet dimension
										// and the first data validation range are all moved to end
										// on the last written row, so they cover exactly the new
										// data.
										tableReference.Last.RowIndex = rowIndex;
										var newTableReference = tableReference.ToString();
										table.Reference = newTableReference;
										table.AutoFilter.Reference = newTableReference;
										table.Save();
										var newSheetReference = ExcelCellRangeReference.Parse(worksheetPart.Worksheet.SheetDimension.Reference);
										newSheetReference.Last.RowIndex = rowIndex;
										worksheetPart.Worksheet.SheetDimension.Reference = newSheetReference.ToString();
										this.UpdateDataValidationReference(worksheetPart, rowIndex);
									}
									else
									{
										this.AddError(Properties.Resources.AnExceptionOccurredWhileReadingTheFile, new[] { filePath, Properties.Resources.ErrorInvalidData });
										success = false;
									}
								}
								else
								{
									this.AddError(Properties.Resources.AnExceptionOccurredWhileReadingTheFile, new[] { filePath, Properties.Resources.ErrorInvalidData });
									success = false;
								}
							}
							else
							{
								this.AddError(Properties.Resources.AnExceptionOccurredWhileReadingTheFile, new[] { filePath, Properties.Resources.ErrorInvalidData });
								success = false;
							}
						}
						else
						{
							this.AddError(Properties.Resources.AnExceptionOccurredWhileReadingTheFile, new[] { filePath, Properties.Resources.ErrorInvalidData });
							success = false;
						}
						// The matrix sheet repeats the setting sheet's steps with matrix columns
						// and runs only if the setting sheet succeeded.
						if (success)
						{
							var sheet2 = workbookPart.Workbook.Sheets.ElementAt(2) as Sheet;
							if (sheet2 != null)
							{
								var entries = this.report.MatrixEntries.Where(x => x.Type.HasFlag(this.reportEntryType));
								this.SetRange(50, 100);
								this.SetStepCount(entries.Count());
								var worksheetPart = workbookPart.GetPartById(sheet2.Id.Value) as WorksheetPart;
								if (worksheetPart != null)
								{
									reportTemplate.Reset();
									var defaultRowHeight = worksheetPart.Worksheet.GetFirstChild<SheetFormatProperties>().DefaultRowHeight;
									if (defaultRowHeight.HasValue)
									{
										reportTemplate.RowHeight = defaultRowHeight.Value;
									}
									foreach (var column in worksheetPart.Worksheet.Descendants<DocumentFormat.OpenXml.Spreadsheet.Column>())
									{
										for (var columnIndex = column.Min.Value; columnIndex <= column.Max.Value; columnIndex++)
										{
											reportTemplate.Columns.Add(columnIndex, new ExcelColumn(column.Width.Value));
										}
									}
									var tableDefinitionPart = worksheetPart.TableDefinitionParts.FirstOrDefault();
									if (tableDefinitionPart != null)
									{
										var sheetData = worksheetPart.Worksheet.GetFirstChild<SheetData>();
										var table = tableDefinitionPart.Table;
										foreach (var tableColumn in table.TableColumns.Descendants<TableColumn>())
										{
											tableColumn.Name = ((string)tableColumn.Name).Replace("P3/P5", this.report.Product);
										}
										var tableReference = ExcelCellRangeReference.Parse(table.Reference);
										if (tableReference != null)
										{
											var lastRow = sheetData.Elements<Row>().Where(x => x.RowIndex.Value == tableReference.Last.RowIndex).FirstOrDefault();
											if (lastRow != null)
											{
												foreach (Cell cell in lastRow)
												{
													var cellReference = ExcelCellRangeReference.Parse(cell.CellReference.Value);
													if (cellReference != null)
													{
														var styleIndex = (uint)(cell.StyleIndex.HasValue ? cell.StyleIndex.Value : 0);
														reportTemplate.Styles.Add(cellReference.First.ColumnIndex, styleIndex);
													}
												}
												lastRow.Remove();
											}
											uint rowIndex = tableReference.First.RowIndex;
											uint orderNumber = 1;
											uint ruleNumber = 1;
											// Numbering follows the same rule as on the setting
											// sheet: order numbers on every row, rule numbers only
											// on Standard entries.
											if (this.reportEntryType == ReportEntryType.Diagnostic)
											{
												foreach (var entry in entries)
												{
													this.PerformStep();
													var row = new Row()
													{
														RowIndex = ++rowIndex
													};
													uint columnIndex = tableReference.First.ColumnIndex;
													AppendCell(row, columnIndex++, reportTemplate, true, orderNumber.ToString());
													AppendCell(row, columnIndex++, reportTemplate, true, entry.Type.HasFlag(ReportEntryType.Standard) ? ruleNumber.ToString() : string.Empty);
													AppendCell(row, columnIndex++, reportTemplate, false, entry.Product);
													AppendCell(row, columnIndex++, reportTemplate, false, entry.MatrixName);
													AppendCell(row, columnIndex++, reportTemplate, false, entry.MatrixId);
													AppendCell(row, columnIndex++, reportTemplate, false, entry.Result);
													AppendCell(row, columnIndex++, reportTemplate, true, entry.Input);
													AppendCell(row, columnIndex++, reportTemplate, true, entry.Output);
													AppendCell(row, columnIndex++, reportTemplate, true, entry.Connection);
													AppendCell(row, columnIndex++, reportTemplate, true, entry.RuleIndex);
													AppendCell(row, columnIndex++, reportTemplate, false, entry.RuleType);
													AppendCell(row, columnIndex++, reportTemplate, false, entry.RuleStatus);
													AppendCell(row, columnIndex++, reportTemplate, false, entry.ConditionExpressionWithFullNames);
													AppendCell(row, columnIndex++, reportTemplate, false, entry.ConditionExpressionWithIdentifiers);
													AppendCell(row, columnIndex++, reportTemplate, false, entry.ConditionExpressionValue);
													AppendCell(row, columnIndex++, reportTemplate, false, entry.InputExpressionWithFullNames);
													AppendCell(row, columnIndex++, reportTemplate, false, entry.InputExpressionWithIdentifiers);
													AppendCell(row, columnIndex++, reportTemplate, false, entry.InputExpressionValue);
													AppendCell(row, columnIndex++, reportTemplate, false, entry.OutputExpressionWithFullNames);
													AppendCell(row, columnIndex++, reportTemplate, false, entry.OutputExpressionWithIdentifiers);
													AppendCell(row, columnIndex++, reportTemplate, false, entry.OutputExpressionValue);
													AppendCell(row, columnIndex++, reportTemplate, false, entry.Errors);
													AppendCell(row, columnIndex++, reportTemplate, false, entry.Comment);
													sheetData.AppendChild(row);
													orderNumber++;
													if (entry.Type.HasFlag(ReportEntryType.Standard))
													{
														ruleNumber++;
													}
												}
											}
											else
											{
												foreach (var entry in entries)
												{
													this.PerformStep();
													var row = new Row()
													{
														RowIndex = ++rowIndex
													};
													uint columnIndex = tableReference.First.ColumnIndex;
													AppendCell(row, columnIndex++, reportTemplate, true, ruleNumber.ToString());
													AppendCell(row, columnIndex++, reportTemplate, false, entry.Product);
													AppendCell(row, columnIndex++, reportTemplate, false, entry.MatrixName);
													AppendCell(row, columnIndex++, reportTemplate, false, entry.Result);
													AppendCell(row, columnIndex++, reportTemplate, true, entry.Input);
													AppendCell(row, columnIndex++, reportTemplate, true, entry.Output);
													AppendCell(row, columnIndex++, reportTemplate, true, entry.Connection);
													// As on the setting sheet, null leaves this column
													// without a cell.
													AppendCell(row, columnIndex++, reportTemplate, false, null);
													AppendCell(row, columnIndex++, reportTemplate, false, !string.IsNullOrEmpty(entry.Errors) ? entry.Errors : entry.Comment);
													sheetData.AppendChild(row);
													ruleNumber++;
												}
											}
											tableReference.Last.RowIndex = rowIndex;
											var newTableReference = tableReference.ToString();
											table.Reference = newTableReference;
											table.AutoFilter.Reference = newTableReference;
											table.Save();
											var newSheetReference = ExcelCellRangeReference.Parse(worksheetPart.Worksheet.SheetDimension.Reference);
											newSheetReference.Last.RowIndex = rowIndex;
											worksheetPart.Worksheet.SheetDimension.Reference = newSheetReference.ToString();
											this.UpdateDataValidationReference(worksheetPart, rowIndex);
										}
										else
										{
											this.AddError(Properties.Resources.AnExceptionOccurredWhileReadingTheFile, new[] { filePath, Properties.Resources.ErrorInvalidData });
											success = false;
										}
									}
									else
									{
										this.AddError(Properties.Resources.AnExceptionOccurredWhileReadingTheFile, new[] { filePath, Properties.Resources.ErrorInvalidData });
										success = false;
									}
								}
								else
								{
									this.AddError(Properties.Resources.AnExceptionOccurredWhileReadingTheFile, new[] { filePath, Properties.Resources.ErrorInvalidData });
									success = false;
								}
							}
							else
							{
								this.AddError(Properties.Resources.AnExceptionOccurredWhileReadingTheFile, new[] { filePath, Properties.Resources.ErrorInvalidData });
								success = false;
							}
						}
						if (success)
						{
							var sheet0 = workbookPart.Workbook.Sheets.ElementAt(0) as Sheet;
							if (sheet0 != null)
							{
								var worksheetPart = workbookPart.GetPartById(sheet0.Id.Value) as WorksheetPart;
								if (worksheetPart != null)
								{
									// Only inline-string cells are checked, and these include
									// every cell converted from the shared string table earlier.
									foreach (var cell in worksheetPart.Worksheet.Descendants<Cell>())
									{
										if (cell.DataType != null && cell.DataType == CellValues.InlineString)
										{
											// A placeholder is text made of spreadsheet/, one or
											// more segments each ending in a slash, then @ and a
											// key. For spreadsheet/totals/@count the captured key
											// is count.
											var match = Regex.Match(cell.InnerText, @"^spreadsheet/(?:.+/)+@(.+)$");
											if (match.Success)
											{
												string valueId = match.Groups[1].Value;
												cell.RemoveAllChildren();
												// A found summary item is written as a number or as
												// inline text, according to IsNumeric. A key not in
												// the summary leaves an empty text cell, so no
												// placeholder text survives.
												if (this.report.Summary.Items.TryGetValue(valueId, out ReportSummaryItem item))
												{
													if (item.IsNumeric)
													{
														cell.DataType = CellValues.Number;
														cell.CellValue = new CellValue(item.Value);
													}
													else
													{
														cell.RemoveAllChildren();
														cell.DataType = CellValues.InlineString;
														cell.Append(new InlineString(new Text(item.Value)));
													}
												}
												else
												{
													cell.RemoveAllChildren();
													cell.DataType = CellValues.InlineString;
													cell.Append(new InlineString(new Text(string.Empty)));
												}
											}
										}
									}
								}
								else
								{
									this.AddError(Properties.Resources.AnExceptionOccurredWhileReadingTheFile, new[] { filePath, Properties.Resources.ErrorInvalidData });
									success = false;
								}
							}
							else
							{
								this.AddError(Properties.Resources.AnExceptionOccurredWhileReadingTheFile, new[] { filePath, Properties.Resources.ErrorInvalidData });
								success = false;
							}
						}
					}
					else
					{
						this.AddError(Properties.Resources.AnExceptionOccurredWhileReadingTheFile, new[] { filePath, Properties.Resources.ErrorInvalidData });
						success = false;
					}
					if (success)
					{
						// Saving happens only after all stages have succeeded. On failure the
						// edits are not saved and the finally block removes the copy.
						Loggers.Info(Properties.Resources.SavingFileStarted, filePath);
						workbookPart.Workbook.Save();
						spreadsheetDocument.Close();
						Loggers.Info(Properties.Resources.SavingFileCompleted, filePath);
					}
				}
			}
			catch (System.Exception exception)
			{
				this.AddException(Properties.Resources.AnExceptionOccurredWhileWritingTheFile, new[] { filePath, exception.Message });
				success = false;
			}
			finally
			{
				// When success is false here, the copied file is deleted so that a failed write
				// leaves no partial report behind. A failed delete is recorded as another
				// exception.
				if (!success && System.IO.File.Exists(filePath))
				{
					try
					{
						System.IO.File.Delete(filePath);
					}
					catch (System.Exception exception)
					{
						this.AddException(Properties.Resources.AnExceptionOccurredWhileDeletingTheFile, new[] { filePath, exception.Message });
						success = false;
					}
				}
			}
			return success;
		}

		/// <summary>
		/// Moves the end of the first range of the first DataValidation element on the sheet to
		/// currentRowIndex. For a range ending on row 2 and a currentRowIndex of 10, the range then
		/// ends on row 10. Sheets without data validation, or whose reference cannot be parsed, are
		/// left unchanged.
		/// </summary>
		private void UpdateDataValidationReference(WorksheetPart worksheetPart, uint currentRowIndex)
		{
			var dataValidations = worksheetPart.Worksheet.GetFirstChild<DataValidations>();
			if (dataValidations != null)
			{
				var dataValidation = dataValidations.GetFirstChild<DataValidation>();
				if (dataValidation != null)
				{
					var reference = dataValidation.SequenceOfReferences.FirstOrDefault();
					if (reference != null)
					{
						var range = ExcelCellRangeReference.Parse(reference.Value);
						if (range != null)
						{
							range.Last.RowIndex = currentRowIndex;
							reference.InnerText = range.ToString();
						}
					}
				}
			}
		}

		/// <summary>
		/// Adds one cell at columnIndex to row, using the style recorded for that column from the
		/// template's sample row. A null value adds no cell at all. When autoType is true and
		/// ExpressionFactory.IsDouble accepts the value, the cell is stored as a number; otherwise
		/// it is stored as a string.
		/// </summary>
		static void AppendCell(Row row, uint columnIndex, ExcelReportTemplate reportTemplate, bool autoType, string value)
		{	
			if (value != null)
			{
				string cellReference = ExcelCellReference.GetReference(columnIndex, row.RowIndex);
				uint styleIndex = reportTemplate.Styles[columnIndex];
				var valueType = autoType && ExpressionFactory.IsDouble(value) ? CellValues.Number : CellValues.String;
				Cell cell = new Cell()
				{
					CellReference = cellReference,
					StyleIndex = styleIndex,
					DataType = valueType,
					CellValue = new CellValue(value)
				};
				// For wrapping formats the row height is raised to fit the text. The line count
				// sums GetLineCount over each part split at Environment.NewLine, so with a
				// RowHeight of 15 a count of 3 gives a height of 45. The height is only ever
				// raised, so the tallest cell in the row sets it.
				if (reportTemplate.Formats[styleIndex].WrapText)
				{
					int lineCount = 0;
					foreach (var valueLine in value.Split(new[] { System.Environment.NewLine }, System.StringSplitOptions.None))
					{
						lineCount += reportTemplate.GetLineCount(columnIndex, valueLine);
					}
					if (lineCount > 1)
					{
						var height = System.Math.Round(lineCount * reportTemplate.RowHeight, 1);
						if (row.Height == null || row.Height < height)
						{
							row.Height = height;
						}
					}
				}
				row.AppendChild(cell);
			}
		}
	}
}
