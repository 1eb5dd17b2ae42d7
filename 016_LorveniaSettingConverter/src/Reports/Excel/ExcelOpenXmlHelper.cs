/*
 * Models spreadsheet cell addresses and per-column layout settings for Excel output.
 * ExcelCellReference converts between one-based column and row indexes and A1-style text, writing
 * columns as letters in a base 26 that has no zero digit. ExcelCellRangeReference builds on those
 * conversions to parse and print "first:last" ranges. ExcelCellFormats, ExcelCellStyles and
 * ExcelColumns are small lookups keyed by column index. Each returns a fallback for a column never
 * added: no wrap, style 0 or width 0.
 */
using DocumentFormat.OpenXml;
using DocumentFormat.OpenXml.Spreadsheet;
using DocumentFormat.OpenXml.Packaging;
using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;
using Lorvenia.SettingConverter.Consts;
using System.Globalization;

namespace Lorvenia.SettingConverter.Reports.Excel
{
	/// <summary>
	/// Holds two corner cells; a range parsed from a single cell has identical First and Last.
	/// </summary>
	class ExcelCellRangeReference
	{
		#region Properties

		public ExcelCellReference First { get; protected set; }
		
		public ExcelCellReference Last { get; protected set; }

		#endregion Properties

		#region Constructor

		public ExcelCellRangeReference(uint firstColumnIndex, uint firstRowIndex, uint lastColumnIndex, uint lastRowIndex)
		{
			First = new ExcelCellReference(firstColumnIndex, firstRowIndex);
			Last = new ExcelCellReference(lastColumnIndex, lastRowIndex);
		}

		#endregion Constructor

		#region Public methods

		#region Conversions

		/// <summary>
		/// Returns null when the text has no cell-like match or when any coordinate fails the range
		/// checks below. The pattern is not anchored, so the first match anywhere in the string is
		/// used. A missing second half copies the first cell, so "C7" yields C7:C7.
		/// </summary>
		public static ExcelCellRangeReference Parse(string reference)
		{
			ExcelCellRangeReference cell = null;
			Match match = Regex.Match(reference, "([A-Z]+)([0-9]+)(?:\\:([A-Z]+)([0-9]+))?");
			if (match.Success)
			{
				string firstColumnName = match.Groups[1].Value;
				string firstRowName = match.Groups[2].Value;
				string lastColumnName = match.Groups[3].Success ? match.Groups[3].Value : firstColumnName;
				string lastRowName = match.Groups[4].Success ? match.Groups[4].Value : firstRowName;
				// Check coordinates range
				if (ExcelCellReference.ConvertColumnNameToIndex(firstColumnName, out uint firstColumnIndex)
					& ExcelCellReference.ConvertRowNameToIndex(firstRowName, out uint firstRowIndex)
						& ExcelCellReference.ConvertColumnNameToIndex(lastColumnName, out uint lastColumnIndex)
							& ExcelCellReference.ConvertRowNameToIndex(lastRowName, out uint lastRowIndex))
				{
					// Reached only when all four conversions succeed; the single & means every
					// conversion runs even after an earlier one fails.
					cell = new ExcelCellRangeReference(firstColumnIndex, firstRowIndex, lastColumnIndex, lastRowIndex);
				}
			}
			return cell;
		}

		public override string ToString()
		{
			// Always prints both corners, so a range parsed from "C7" prints as "C7:C7".
			return string.Format(Globals.InternalFormatProvider, "{0}:{1}", First.ToString(), Last.ToString());
		}

		#endregion Conversions 

		#endregion Public methods
	}

	class ExcelCellFormat
	{
		public bool WrapText { get; }

		public ExcelCellFormat(bool wrapText)
		{
			WrapText = wrapText;
		}
	}

	/// <summary>
	/// Wrap settings per column index. Reading an unknown column returns Default instead of
	/// failing, while Add throws on a repeated column index, as Dictionary.Add does.
	/// </summary>
	class ExcelCellFormats
	{
		public static readonly ExcelCellFormat Default = new ExcelCellFormat(false);

		private readonly Dictionary<uint, ExcelCellFormat> formats = new Dictionary<uint, ExcelCellFormat>();

		public void Clear() => formats.Clear();

		public void Add(uint columnIndex, ExcelCellFormat format) => formats.Add(columnIndex, format);

		public ExcelCellFormat this[uint i]
		{
			get
			{
				if (!formats.ContainsKey(i))
					return Default;
				return formats[i];
			}
		}
	}

	/// <summary>
	/// Maps a column index to a style index; a column that was never added reads as style 0.
	/// </summary>
	class ExcelCellStyles
	{
		private readonly Dictionary<uint, uint> styles = new Dictionary<uint, uint>();

		public void Clear() => styles.Clear();

		public void Add(uint columnIndex, uint styleIndex) => styles.Add(columnIndex, styleIndex);

		public uint this[uint i]
		{
			get
			{
				if (!styles.ContainsKey(i))
					return 0;
				return styles[i];
			}
		}
	}

	class ExcelCellReference
	{
		#region Properties

		public uint ColumnIndex { get; set; }

		public uint RowIndex { get; set; }

		#endregion Properties

		#region Constructor

		public ExcelCellReference(uint columnIndex, uint rowIndex)
		{
			ColumnIndex = columnIndex;
			RowIndex = rowIndex;
		}

		#endregion Constructor

		#region Public methods

		#region Conversions

		/// <summary>
		/// Reads letters in base 26 with A=1 to Z=26, so "AB" gives 0*26+1=1, then 1*26+2=28. Input
		/// is upper-cased first, and success requires a result from 1 to 16384. Null or empty input
		/// gives false with index 0.
		/// </summary>
		public static bool ConvertColumnNameToIndex(string column, out uint columnIndex)
		{
			bool succeded = false;
			columnIndex = 0;
			if (!string.IsNullOrEmpty(column))
			{
				column = column.ToUpperInvariant();
				for (int i = 0; i < column.Length; i++)
				{
					columnIndex *= 26;
					columnIndex += column[i] - 65U + 1U;
				}
				succeded = (columnIndex >= 1U && columnIndex <= 16384U);
			}
			return succeded;
		}

		/// <summary>
		/// Builds letters from right to left as the inverse of ConvertColumnNameToIndex. For 28,
		/// the remainder is 1 ('B'), then (28-1)/26=1 leaves remainder 0 ('A'), giving "AB"; 26
		/// gives "Z". Index 0 yields an empty string.
		/// </summary>
		public static string ConvertColumnIndexToName(uint columnIndex)
		{
			string columnName = string.Empty;
			while (columnIndex > 0)
			{
				uint remainder = (columnIndex - 1) % 26;
				columnName = Convert.ToChar('A' + remainder).ToString() + columnName;
				columnIndex = (columnIndex - remainder) / 26;
			}
			return columnName;
		}

		/// <summary>
		/// Succeeds only for an unsigned number from 1 to 1048576. On failure rowIndex is 0 if
		/// parsing failed, or holds the parsed out-of-range value.
		/// </summary>
		public static bool ConvertRowNameToIndex(string row, out uint rowIndex)
		{
			bool succeded = false;
			rowIndex = 0;
			if (!string.IsNullOrEmpty(row))
			{
				if (uint.TryParse(row, out rowIndex))
				{
					succeded = (rowIndex >= 1U && rowIndex <= 1048576U);
				}
			}
			return succeded;
		}

		public static string ConvertRowIndexToName(uint rowIndex)
		{
			// Invariant culture keeps the row digits free of culture-specific formatting.
			return rowIndex.ToString(CultureInfo.InvariantCulture);
		}

		#endregion Conversions

		#region Serialization

		/// <summary>
		/// Column 3, row 7 gives "C7".
		/// </summary>
		public static string GetReference(uint columnIndex, uint rowIndex)
		{
			return ConvertColumnIndexToName(columnIndex) + ConvertRowIndexToName(rowIndex);
		}

		public override string ToString()
		{
			return GetReference(ColumnIndex, RowIndex);
		}
		#endregion Serialization

		#endregion Public methods
	}

	class ExcelColumn
	{
		public double Width { get; }

		public ExcelColumn(double width)
		{
			Width = width;
		}
	}

	/// <summary>
	/// Column widths per column index; Default has width 0 and is returned for any column never
	/// added.
	/// </summary>
	class ExcelColumns
	{
		public static readonly ExcelColumn Default = new ExcelColumn(0);

		private readonly Dictionary<uint, ExcelColumn> columns = new Dictionary<uint, ExcelColumn>();

		public void Clear() => columns.Clear();

		public void Add(uint columnIndex, ExcelColumn column) => columns.Add(columnIndex, column);

		public ExcelColumn this[uint i]
		{
			get
			{
				if (!columns.ContainsKey(i))
					return Default;
				return columns[i];
			}
		}
	}
}
