using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Resources;
using System.Windows.Forms;
using Studio.Tools.CCT.Data;
using Studio.Tools.CCT.Interface;
using UserCurveTool.Languages;

namespace Studio.Tools.CCT.View.FormulaView
{
    /// <summary>
    /// The formula editor: name, expression, characteristic, template and the values of the formula's
    /// constants (Q is the current multiple); opens and saves a formula file and generates a curve from it
    /// over the template's points.
    /// </summary>
    public class CurveFormulaForm : Form, IView
    {
        private readonly CurveDocument mDocument;
        private Formula mFormula;

        private readonly TextBox txtName = new TextBox();
        private readonly TextBox txtExpression = new TextBox();
        private readonly ComboBox cbCharacteristic = new ComboBox();
        private readonly ComboBox cbTemplate = new ComboBox();
        private readonly DataGridView gridConstants = new DataGridView();
        private readonly Button btnOpen = new Button();
        private readonly Button btnSave = new Button();
        private readonly Button btnGenerate = new Button();
        private readonly Button btnClose = new Button();
        private readonly OpenFileDialog openDialog = new OpenFileDialog();
        private readonly SaveFileDialog saveDialog = new SaveFileDialog();

        public CurveFormulaForm(CurveDocument document)
        {
            mDocument = document;
            Width = 520;
            Height = 420;

            TableLayoutPanel layout = new TableLayoutPanel { Dock = DockStyle.Fill, ColumnCount = 1 };
            txtName.Dock = txtExpression.Dock = cbCharacteristic.Dock = cbTemplate.Dock = DockStyle.Fill;
            txtName.MaxLength = Curve.FORMULA_NAME_LENGTH;
            cbCharacteristic.DropDownStyle = cbTemplate.DropDownStyle = ComboBoxStyle.DropDownList;
            gridConstants.Dock = DockStyle.Fill;
            gridConstants.Columns.Add("Name", "Name");
            gridConstants.Columns.Add("Value", "Value");
            gridConstants.Columns[0].ReadOnly = true;
            gridConstants.AllowUserToAddRows = false;
            gridConstants.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill;
            FlowLayoutPanel buttons = new FlowLayoutPanel { Dock = DockStyle.Fill, AutoSize = true };
            buttons.Controls.AddRange(new Control[] { btnOpen, btnSave, btnGenerate, btnClose });
            layout.Controls.AddRange(new Control[] { txtName, txtExpression, cbCharacteristic, cbTemplate, gridConstants, buttons });
            for (int i = 0; i < 4; i++)
                layout.RowStyles.Add(new RowStyle(SizeType.AutoSize));
            layout.RowStyles.Add(new RowStyle(SizeType.Percent, 100));
            layout.RowStyles.Add(new RowStyle(SizeType.AutoSize));
            Controls.Add(layout);

            mDocument.FillTemplates(cbTemplate);
            openDialog.Filter = saveDialog.Filter = "XML (*.xml)|*.xml";
            txtExpression.TextChanged += (s, e) => ParseExpression();
            btnOpen.Click += (s, e) => { if (openDialog.ShowDialog(this) == DialogResult.OK) OpenFormula(openDialog.FileName); };
            btnSave.Click += (s, e) => { if (saveDialog.ShowDialog(this) == DialogResult.OK) SaveFormula(saveDialog.FileName); };
            btnGenerate.Click += (s, e) => GenerateCurve();
            btnClose.Click += (s, e) => Close();
            Load += CurveFormulaForm_Load;

            ChangeLanguage(LanguageResources.Manager);
            ShowFormula(mDocument.NewFormula());
        }

        /// <summary>
        /// True when the caller asked for a new formula; false lets the editor open the formula file
        /// named on the command line.
        /// </summary>
        public bool ParentOpensFile { get; set; }

        public Formula Formula
        {
            get { return mFormula; }
        }

        public TextBox ExpressionBox
        {
            get { return txtExpression; }
        }

        public ComboBox TemplateCombo
        {
            get { return cbTemplate; }
        }

        public DataGridView ConstantsGrid
        {
            get { return gridConstants; }
        }

        private void CurveFormulaForm_Load(object sender, EventArgs e)
        {
            if (ParentOpensFile)
                return;
            foreach (string arg in Environment.GetCommandLineArgs())
            {
                if (arg.EndsWith(".xml", StringComparison.InvariantCultureIgnoreCase) && File.Exists(arg))
                {
                    OpenFormula(arg);
                    return;
                }
            }
        }

        private void ShowFormula(Formula formula)
        {
            mFormula = formula;
            txtName.Text = formula.Name;
            cbCharacteristic.SelectedIndex = formula.CurveCharacteristicType == eCurveCharacteristicType.eReset ? 1 : 0;
            int templateIndex = 0;
            for (int i = 1; i < cbTemplate.Items.Count; i++)
                if (((Template)cbTemplate.Items[i]).Name == formula.CurveTemplateName)
                    templateIndex = i;
            cbTemplate.SelectedIndex = templateIndex;
            gridConstants.Rows.Clear();
            txtExpression.Text = string.IsNullOrEmpty(formula.Expression) ? Formula.mDefaultExpression : formula.Expression;
            ParseExpression();
        }

        /// <summary>
        /// Parses the expression and lists its constants (all but Q), keeping values already typed.
        /// </summary>
        private void ParseExpression()
        {
            Dictionary<string, object> typed = new Dictionary<string, object>();
            foreach (DataGridViewRow row in gridConstants.Rows)
                typed[(string)row.Cells[0].Value] = row.Cells[1].Value;
            mFormula.Expression = txtExpression.Text;
            gridConstants.Rows.Clear();
            if (!mFormula.Parse())
                return;
            foreach (KeyValuePair<string, double> constant in mFormula.Constants)
            {
                if (constant.Key == "Q")
                    continue;
                object value;
                if (!typed.TryGetValue(constant.Key, out value))
                    value = constant.Value.ToString(CultureInfo.CurrentCulture);
                gridConstants.Rows.Add(constant.Key, value);
            }
        }

        /// <summary>
        /// Takes the fields into the formula; false when the expression doesn't parse.
        /// </summary>
        private bool TakeFields()
        {
            gridConstants.EndEdit();
            mFormula.Name = txtName.Text;
            mFormula.CurveCharacteristicType = cbCharacteristic.SelectedIndex == 1 ? eCurveCharacteristicType.eReset : eCurveCharacteristicType.eOperate;
            Template template = cbTemplate.SelectedItem as Template;
            mFormula.CurveTemplateName = template == null ? string.Empty : template.Name;
            mFormula.Expression = txtExpression.Text;
            if (!mFormula.Parse())
                return false;
            foreach (DataGridViewRow row in gridConstants.Rows)
                mFormula.Constants[(string)row.Cells[0].Value] = CurveConverts.ToDouble(row.Cells[1].Value ?? "0");
            return true;
        }

        public int OpenFormula(string path)
        {
            Formula formula = mDocument.NewFormula();
            formula.FileDirectory = Path.GetDirectoryName(path);
            formula.FileName = Path.GetFileName(path);
            int result = formula.Open();
            if (result == 0)
                ShowFormula(formula);
            return result;
        }

        public int SaveFormula(string path)
        {
            if (!TakeFields())
                return -1;
            mFormula.FileDirectory = Path.GetDirectoryName(path);
            mFormula.FileName = Path.GetFileName(path);
            int result = mFormula.Save();
            if (result == 0)
                mFormula.Modified = false;
            return result;
        }

        /// <summary>
        /// Generates a curve from the formula over the chosen template's points and adds it to the
        /// document (see CurveDocument.GenerateCurve for the result codes).
        /// </summary>
        public int GenerateCurve()
        {
            if (!TakeFields())
            {
                MessageBox.Show(this, LanguageResources.GetString("Formula"), LanguageResources.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                return -1;
            }
            if (!(cbTemplate.SelectedItem is Template))
            {
                MessageBox.Show(this, LanguageResources.GetString("TemplateIsNotSelected"), LanguageResources.GetString("Information"), MessageBoxButtons.OK, MessageBoxIcon.Information);
                return -2;
            }
            return mDocument.GenerateCurve(mFormula, cbTemplate.SelectedItem, mFormula.Name);
        }

        public void ChangeLanguage(ResourceManager rm)
        {
            Text = rm.GetString("&ShowFormulaEditor").Replace("&", string.Empty);
            btnOpen.Text = rm.GetString("Open");
            btnSave.Text = rm.GetString("&FormulaSaveAs").Replace("&", string.Empty);
            btnGenerate.Text = rm.GetString("GenerateOptions");
            btnClose.Text = rm.GetString("Close");
            int selected = cbCharacteristic.SelectedIndex;
            cbCharacteristic.Items.Clear();
            cbCharacteristic.Items.Add("Operate");
            cbCharacteristic.Items.Add("Reset");
            cbCharacteristic.SelectedIndex = Math.Max(0, selected);
        }
    }
}
