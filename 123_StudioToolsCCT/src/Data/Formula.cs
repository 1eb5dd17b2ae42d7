/*
 * Describes a formula: an expression evaluated through the Eval.Evaluator base, named numeric
 * constants, a characteristic type, a template name and an optional definite-minimum-time cutoff
 * (DMTx, DMTy, DMTstate). Parse sets the validity flag, and EvaluateFormula returns 0 until it is
 * true. Open and Save round-trip the formula through an XML file shaped by a schema located
 * relative to the executable. In that file a Data table holds one row of formula fields and a
 * Constant table holds name/value pairs. On Open, the stored constants are applied after parsing.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.IO;
using System.Windows.Forms;
using System.Xml;
using System.Xml.XPath;
using System.Xml.Schema;
using UserCurveTool.Languages;
using Studio.Tools.CCT.Data.Interface;
using System.Data.SqlTypes;
using System.Data;
using System.Xml.Serialization;
using System.Globalization;

namespace Studio.Tools.CCT.Data
{
    #region FormulaConstants
    static class FormulaConstants
    {
        public static string sXmlSchemasFolder = "Schemas";
        public static string sXmlSchemaFile_1_1 = "formula_1.1.xsd";
        public static string sXmlSchemaFile_1_0 = "formula_1.0.xsd";
    }
    #endregion

    /// <summary>
    /// Formula definition class.
    /// </summary>
    public class Formula : Eval.Evaluator, IStoredInFileElement, IModifiedElement
    {
        #region Constants definitions
        /// <summary>
        /// Relative path that Open and Save combine with the executable's directory; both read and
        /// write against this 1.1 schema.
        /// </summary>
        private string mSchemaFile = @"Schemas\formula_1.1.xsd";

        /// <summary>
        /// Q in this expression is the variable GenerateCurve assigns for each sampled point.
        /// </summary>
        public static string mDefaultExpression = "TMS * (K / ((Q^ALPHA) - 1) + C)";
        #endregion Constants definitions
        #region Members
        private string mName;
        private string mExpression = string.Empty;
        private eCurveCharacteristicType mCharacteristic;
        private string mCurveTemplateName;

        private bool mIsValid;
        private double mDMTx;
        private double mDMTy;
        private bool mDMTstate;

        private string mFileName = string.Empty;
        private string mFileDirectory = string.Empty;
        #endregion
        #region Modified Property
        private bool mModified;
        /// <summary>
        /// Set by the Expression setter whenever the text actually changes, and cleared at the end
        /// of the constructor so a new formula starts unmodified.
        /// </summary>
        public bool Modified
        {
            get { return mModified; }
            set 
            { 
                if (mModified != value)
                    mModified = value;
            }
        }
        #endregion Modified Property
        #region FileName
        public string FileName
        {
            get { return mFileName; }
            // Null is stored as empty, so FileFullPath never passes null to Path.Combine.
            set 
            {
                if (string.IsNullOrEmpty(value)) 
                    mFileName = string.Empty;
                else
                    mFileName = value;
            }
        }
        #endregion FileName
        #region FileDirectory
        public string FileDirectory
        {
            get { return mFileDirectory; }
            set 
            {
                if (string.IsNullOrEmpty(value)) 
                    mFileDirectory = string.Empty;
                else
                    mFileDirectory = value;
            }
        }
        #endregion FileDirectory
        #region FileFullPath
        /// <summary>
        /// An invalid combination is turned into an empty string, as is an empty directory with an
        /// empty file name; Open and Save both treat the empty path as failure and return -1.
        /// </summary>
        public string FileFullPath
        {
            get
            {
                String sPath = String.Empty;

                try
                {
                    sPath = Path.Combine(FileDirectory, FileName);
                }
                catch (Exception)
                {
                    sPath = String.Empty;
                }

                return sPath;
            }
        }

        #endregion FileFullPath

        #region mFormulaName
        public static string mNewFormulaName
        {
            // Localized default name; CurveDocument.NewFormula assigns it to each new formula.
            get 
            {
                return LanguageResources.GetString("NewFormula");
            }
        }

        #endregion mFormulaName
        
        #region Name
        public string Name
        {
            get { return mName; }
            set { mName = value; }
        }
        #endregion

        #region Expression
        /// <summary>
        /// Formula expression
        /// </summary>
        public string Expression
        {
            get { return mExpression; }
            set { 
                // Only a different value replaces the expression and marks the formula modified.
                // If the comparison throws, the expression is reset to empty without touching
                // Modified.
                try
                {
                    if (mExpression.CompareTo(value) != 0)
                    {
                        mExpression = value; 
                        Modified = true;
                    }
                }
                catch (Exception)
                {
                    mExpression = string.Empty; 
                }
                 }
        }
        #endregion

        #region CurveCharacteristicType
        /// <summary>
        /// The curve characteristic
        /// </summary>
        public eCurveCharacteristicType CurveCharacteristicType
        {
            get { return mCharacteristic; }
            set { mCharacteristic = value; }
        }
        #endregion

        #region CurveTemplateName
        /// <summary>
        /// Template name defined by formula
        /// </summary>
        public string CurveTemplateName
        {
            get { return mCurveTemplateName; }
            set { mCurveTemplateName = value; }
        }
        #endregion

        #region Constants
        /// <summary>
        /// A collection of defined constants in formula
        /// </summary>
        public Dictionary<string, double> Constants
        {
            // Backed by the evaluator base's dictionary. GenerateCurve writes Q into it before
            // each evaluation, and Open writes the stored values after parsing.
            get { return mConstants; }
            set { mConstants = value; }
        }
        #endregion

        #region isValid
        /// <summary>
        /// The state of formula validation
        /// </summary>
        public bool isValid
        {
            // Read-only here: changed only by the constructor, which sets false, and by Parse.
            get { return mIsValid; }
        }
        #endregion

        #region DMT - Definite minimum time

        #region DMTx
        public double DMTx
        {
            // DMTx is the x threshold, DMTy the constant y used beyond it, and DMTstate turns the
            // cutoff on; GenerateCurve reads all three.
            get { return mDMTx; }
            set { mDMTx = value; }
        }
        #endregion DMTx

        #region DMTy
        public double DMTy
        {
            get { return mDMTy; }
            set { mDMTy = value; }
        }
        #endregion DMTy

        #region DMTstate
        public bool DMTstate
        {
            get { return mDMTstate; }
            set { mDMTstate = value; }
        }
        #endregion DMTstate

        #endregion DMT - Definite minimum time

        #region Ctors, Init
        public Formula() : this(string.Empty) { }

        public Formula(string expr)
        {
            // Expression is assigned through its setter, which marks the formula modified for a
            // non-empty expr; Modified is therefore cleared again at the end.
            mIsValid = false;

            FileName = string.Empty;
            FileDirectory = string.Empty;

            Expression = expr;

            DMTx = 0;
            DMTy = 0;
            DMTstate = false;

            // Set default characteristic type to eUnknown
            CurveCharacteristicType = eCurveCharacteristicType.eUnknown;

            // Setup initial modified
            Modified = false;
        }

        #endregion

        #region Functions
        /// <summary>
        /// Parse the current expression
        /// </summary>
        /// <returns></returns>
        public bool Parse()
        {
            // An empty expression skips parsing and leaves the previous validity result in place,
            // which is false for a formula never parsed.
            if (!string.IsNullOrEmpty(mExpression))
                mIsValid = GetConstants(mExpression);
            return mIsValid;
        }

        /// <summary>
        /// Evaluate the formula and return the result of the evaluation
        /// </summary>
        /// <returns>The result of the formula</returns>
        public double EvaluateFormula()
        {
            // An unparsed or invalid formula yields 0 instead of an error. Evaluation failures are
            // rewrapped as a generic exception, which GenerateCurve catches to retry with a tiny
            // Q.
            if (mIsValid)
            {
                try
                {
                    return Evaluate();
                }
                catch (Exception)
                {
                    throw new Exception("Invalid Formula");
                }
            }
            return 0;
        }
        #endregion

        #region Open
        public int Open()
        {
            // Returns -1 for an empty path, a missing schema, or any exception after showing its
            // message, and 0 on success. Only the first row of the Data table is read.
            string sFilePath = FileFullPath;
            if (String.IsNullOrEmpty(sFilePath)) return -1;

            XmlDataDocument xmlDoc = null;
            try
            {
                string sSchemaFilePath = Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), mSchemaFile);

                if (!CheckIfSchemaExist(sSchemaFilePath))
                    return -1;

                xmlDoc = new XmlDataDocument();
                // The schema is loaded first so the DataSet already has its tables and column
                // types when the data is read.
                xmlDoc.DataSet.ReadXmlSchema(sSchemaFilePath);
                xmlDoc.DataSet.ReadXml(sFilePath);

                DataRow dr = xmlDoc.DataSet.Tables[mTableDataName].Rows[0];

                Name                    = Convert.ToString(dr["Name"]);
                Expression              = Convert.ToString(dr[mTableDataColumnExpressionName]);
                CurveCharacteristicType = (eCurveCharacteristicType)Convert.ToInt32(dr[mTableDataColumnCharacteristicName]);
                CurveTemplateName       = Convert.ToString(dr[mTableDataColumnCurveTemplateName]);

                // Parse runs before the constant rows are applied, so values from the file replace
                // whatever the constants held after parsing.
                Parse();

                foreach (DataRow dr_c in xmlDoc.DataSet.Tables[mTableConstantName].Rows)
                {
                    mConstants[Convert.ToString(dr_c["Name"])] = CurveConverts.ToDouble(dr_c[mTableConstantColumnValueName]);
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message);
                return -1;
            }
            finally
            {
                // The DataSet is disposed whether loading succeeded or not.
                if (xmlDoc != null && xmlDoc.DataSet != null)
                {
                    xmlDoc.DataSet.Dispose();
                    xmlDoc = null;
                }
            }

            return 0;
        }
        #endregion

        #region CheckIfSchemaExist
        /// <summary>
        /// Returns false, after showing a localized message, when the schema file is missing or the
        /// existence check itself throws.
        /// </summary>
        private bool CheckIfSchemaExist(string strSchemaPath)
        {
            bool bRes = true;
            try
            {
                if (!File.Exists(strSchemaPath))
                {
                    MessageBox.Show(String.Format(LanguageResources.GetString("SchemaFileDoesNotExist"), strSchemaPath));
                    bRes = false;
                }
            }
            catch (Exception)
            {
                MessageBox.Show(string.Format("{0}: [{1} '{2}'].", LanguageResources.GetString("InternalError"),
                    LanguageResources.GetString("CheckingASchemaExisting"), strSchemaPath), LanguageResources.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                bRes = false;
            }
            return bRes;
        }
        #endregion

        #region Save
        /// <summary>
        /// Unlike Open, nothing here is caught, so schema-reading or file-writing errors reach the
        /// caller; the return is -1 for an empty path or missing schema and 0 after writing.
        /// </summary>
        public int Save()
        {
            string sFilePath = FileFullPath;
            if (String.IsNullOrEmpty(sFilePath)) return -1;

            string sSchemaFilePath = Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), mSchemaFile);

            if (!CheckIfSchemaExist(sSchemaFilePath))
                return -1;

            XmlDataDocument xmlDoc = new XmlDataDocument();
            xmlDoc.DataSet.ReadXmlSchema(sSchemaFilePath);

            // The DataSet locale is given a culture whose decimal separator is forced to a dot.
            CultureInfo usCulture = new CultureInfo("en-GB", false);
            usCulture.NumberFormat.NumberDecimalSeparator = ".";

            xmlDoc.DataSet.Locale = usCulture;

            #region Store Formula data
            DataTable dtFormula = xmlDoc.DataSet.Tables[mTableDataName];
            DataRow dr = dtFormula.NewRow();

            dr["Name"] = Name;
            dr[mTableDataColumnExpressionName] = Expression;
            dr[mTableDataColumnCharacteristicName] = (int)CurveCharacteristicType;
            dr[mTableDataColumnCurveTemplateName] = CurveTemplateName;

            // The Data table always receives exactly one row, matching the single row Open reads
            // back.
            dtFormula.Rows.Add(dr);
            #endregion

            #region Store constants table
            DataTable dtConstant = xmlDoc.DataSet.Tables[mTableConstantName];

            foreach (KeyValuePair<string, double> c in mConstants)
            {
                // One row per constant, in the dictionary's enumeration order.
                dr = dtConstant.NewRow();
                dr["Name"] = c.Key;
                dr[mTableConstantColumnValueName] = c.Value;
                dtConstant.Rows.Add(dr);
            }
            #endregion
            // Writes the whole DataSet to the target path, replacing an existing file.
            xmlDoc.DataSet.WriteXml(sFilePath);
            return 0;
        }
        #endregion
        #region constants
        /// <summary>
        /// Table and column names must match those defined in the schema, or the row lookups in
        /// Open and Save fail.
        /// </summary>
        private const string mTableDataName = "Data";
        private const string mTableDataColumnNameName = "Name";
        private const string mTableDataColumnExpressionName = "Expression";
        private const string mTableDataColumnCharacteristicName = "Characteristic";
        private const string mTableDataColumnCurveTemplateName = "SelectedTemplateName";
        private const string mTableConstantName = "Constant";
        private const string mTableConstantColumnNameName = "Name";
        private const string mTableConstantColumnValueName = "Value";

        #endregion
    }
}
