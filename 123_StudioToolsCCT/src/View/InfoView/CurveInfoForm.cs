using System;
using System.Globalization;
using System.Resources;
using System.Windows.Forms;
using Studio.Tools.CCT.Data;
using Studio.Tools.CCT.Interface;
using Studio.Tools.CCT.View.Abstract;
using Studio.Tools.CCT.View.GraphView;
using WinFormsUI.Docking;

namespace Studio.Tools.CCT.View.InfoView
{
    /// <summary>
    /// The details of the selected curve: name, description, template, the input table of its points
    /// (Q, T) and which views are drawn. Apply writes the table back into the curve, fills its product
    /// view and redraws it.
    /// </summary>
    public class CurveInfoForm : DockContent, IView
    {
        private readonly CurveDocument mDocument;
        private readonly CurveGraphForm mGraphForm;
        private Curve mCurve;

        private readonly Label lblName = new Label();
        private readonly TextBox txtName = new TextBox();
        private readonly Label lblDescription = new Label();
        private readonly TextBox txtDescription = new TextBox();
        private readonly ComboBox cbTemplate = new ComboBox();
        private readonly CheckBox chkInputView = new CheckBox();
        private readonly CheckBox chkProductView = new CheckBox();
        private readonly DataGridView gridPoints = new DataGridView();
        private readonly Button btnApply = new Button();

        public event EventHandler<DataModificationArgs> DataChanged;

        public CurveInfoForm(CurveDocument document, CurveGraphForm graphForm)
        {
            mDocument = document;
            mGraphForm = graphForm;

            TableLayoutPanel layout = new TableLayoutPanel { Dock = DockStyle.Fill, ColumnCount = 2 };
            layout.ColumnStyles.Add(new ColumnStyle(SizeType.AutoSize));
            layout.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100));
            lblName.AutoSize = lblDescription.AutoSize = true;
            txtName.Dock = txtDescription.Dock = cbTemplate.Dock = DockStyle.Fill;
            txtName.MaxLength = Curve.CURVE_NAME_LOW_LENGTH;
            cbTemplate.DropDownStyle = ComboBoxStyle.DropDownList;
            chkInputView.AutoSize = chkProductView.AutoSize = true;
            gridPoints.Dock = DockStyle.Fill;
            gridPoints.Columns.Add("Q", "Q");
            gridPoints.Columns.Add("T", "T");
            gridPoints.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill;

            layout.Controls.Add(lblName, 0, 0);
            layout.Controls.Add(txtName, 1, 0);
            layout.Controls.Add(lblDescription, 0, 1);
            layout.Controls.Add(txtDescription, 1, 1);
            layout.Controls.Add(cbTemplate, 0, 2);
            layout.SetColumnSpan(cbTemplate, 2);
            layout.Controls.Add(chkInputView, 0, 3);
            layout.Controls.Add(chkProductView, 1, 3);
            layout.Controls.Add(gridPoints, 0, 4);
            layout.SetColumnSpan(gridPoints, 2);
            layout.RowStyles.Add(new RowStyle(SizeType.AutoSize));
            layout.RowStyles.Add(new RowStyle(SizeType.AutoSize));
            layout.RowStyles.Add(new RowStyle(SizeType.AutoSize));
            layout.RowStyles.Add(new RowStyle(SizeType.AutoSize));
            layout.RowStyles.Add(new RowStyle(SizeType.Percent, 100));
            layout.RowStyles.Add(new RowStyle(SizeType.AutoSize));
            layout.Controls.Add(btnApply, 1, 5);
            Controls.Add(layout);

            mDocument.FillTemplates(cbTemplate);
            mDocument.SelectionChange += (s, e) => ShowCurve(e.SelectedCurve);
            chkInputView.CheckedChanged += (s, e) => { if (mCurve != null && mCurve.ShowView != chkInputView.Checked) mDocument.ShowView(mCurve, chkInputView.Checked); };
            chkProductView.CheckedChanged += (s, e) => { if (mCurve != null && mCurve.ShadowCurve != null && mCurve.ShadowCurve.ShowView != chkProductView.Checked) mDocument.ShowView(mCurve.ShadowCurve, chkProductView.Checked); };
            // The button takes the focus as a click gives it on Windows: under Mono a click on it leaves the
            // table's edit box with a focus nothing holds, and the points typed after it are lost.
            btnApply.Click += (s, e) => { btnApply.Focus(); ApplyChanges(); };

            ChangeLanguage(UserCurveTool.Languages.LanguageResources.Manager);
            ShowCurve(mDocument.CurrentSelection);
        }

        public Curve Curve
        {
            get { return mCurve; }
        }

        public DataGridView PointsGrid
        {
            get { return gridPoints; }
        }

        public ComboBox TemplateCombo
        {
            get { return cbTemplate; }
        }

        /// <summary>
        /// Fills the fields from the curve (none: empty and disabled).
        /// </summary>
        public void ShowCurve(Curve curve)
        {
            mCurve = curve;
            gridPoints.Rows.Clear();
            Enabled = curve != null;
            if (curve == null)
                return;
            txtName.Text = curve.NameLow;
            txtDescription.Text = curve.Description;
            cbTemplate.SelectedIndex = curve.Template == null ? 0 : Math.Max(0, cbTemplate.Items.IndexOf(curve.Template));
            foreach (CurvePoint point in curve.Points)
                gridPoints.Rows.Add(point.X.ToString(CultureInfo.CurrentCulture), point.Y.ToString(CultureInfo.CurrentCulture));
            updateVisibilityAndStateViewCheckboxes();
        }

        /// <summary>
        /// Takes name, description, template and the points of the table into the curve, fills its
        /// product view and tells the graph.
        /// </summary>
        public void ApplyChanges()
        {
            if (mCurve == null)
                return;
            gridPoints.EndEdit();
            mCurve.NameLow = txtName.Text;
            mCurve.Description = txtDescription.Text;
            Template template = cbTemplate.SelectedItem as Template;
            if (template != null)
                mDocument.SetCurveTemplate(mCurve, template.Name);

            mCurve.Points.Clear();
            int index = 0;
            foreach (DataGridViewRow row in gridPoints.Rows)
            {
                if (row.IsNewRow || row.Cells[0].Value == null || row.Cells[1].Value == null)
                    continue;
                double q = CurveConverts.ToDouble(row.Cells[0].Value);
                double t = CurveConverts.ToDouble(row.Cells[1].Value);
                mCurve.Points.Add(new CurvePoint(q, t, index++));
            }
            mCurve.Points.Sort();
            mCurve.Modified = true;
            if (mCurve.ShadowCurve != null)
                mDocument.UpdateCurveShadowAndInterpolate(mCurve);
            mDocument.ModifiedCurve(mCurve);
            RaiseDataChanged(mCurve, eDataModificationMode.eUpdateHeader);
        }

        public void RaiseDataChanged(object element, eDataModificationMode mode)
        {
            if (DataChanged != null)
                DataChanged(this, new DataModificationArgs(element, mode));
        }

        public void EnableShowViewButtons()
        {
            chkInputView.Enabled = true;
            chkProductView.Enabled = mCurve != null && mCurve.ShadowCurve != null;
        }

        public void DisableShowViewButtons()
        {
            chkInputView.Enabled = false;
            chkProductView.Enabled = false;
        }

        public void updateVisibilityAndStateViewCheckboxes()
        {
            if (mCurve == null)
                return;
            chkInputView.Checked = mCurve.ShowView;
            chkProductView.Checked = mCurve.ShadowCurve != null && mCurve.ShadowCurve.ShowView;
        }

        public void ChangeLanguage(ResourceManager rm)
        {
            Text = TabText = rm.GetString("ShowCurveDetails");
            lblName.Text = rm.GetString("CurveName");
            lblDescription.Text = rm.GetString("CurveDescription");
            chkInputView.Text = rm.GetString("&InputTableView").Replace("&", string.Empty);
            chkProductView.Text = rm.GetString("ProductView");
            gridPoints.Columns[0].HeaderText = rm.GetString("GridViewPointsQColumn");
            gridPoints.Columns[1].HeaderText = rm.GetString("GridViewPointsTColumn");
            btnApply.Text = rm.GetString("Save");
        }
    }
}
