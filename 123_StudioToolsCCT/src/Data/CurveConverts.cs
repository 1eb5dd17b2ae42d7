/*
 * Defines the event argument types that carry a curve (and, for point double-clicks, a point
 * index) to listeners, a number parser that switches between decimal separators, and the document
 * object that owns the curve list. CurveDocument keeps the curves and the current selection.
 * Adding, removing, modifying or toggling a curve raises CurveListChange with an eChangeMode, and
 * changing the selection raises SelectionChange. GenerateCurve samples a formula over the ranges
 * of a template's curve definition and builds a curve paired with a hidden shadow curve. It then
 * adds the curve, copies its points into the shadow and asks the shadow to interpolate.
 * FillTemplates fills a combo box with a localized placeholder followed by the adapter's
 * templates.
 */
using System;
using System.Text;
using System.Data;
using System.Data.Common;
using System.Data.OleDb;
using System.Drawing;
using System.Windows.Forms;
using ZedGraph;
using System.Globalization;
using Studio.Tools.CCT.Data.Interface;
using System.ComponentModel;
using Studio.Tools.CCT.Data.Templates;
using System.Collections.Generic;
using UserCurveTool.Languages;

namespace Studio.Tools.CCT.Data
{
    #region Event objects
    
    #region CurveSelectionEventArgs

    /// <summary>
    /// Carries the newly selected curve to SelectionChange handlers; RaiseSelectionChange passes
    /// the value unchecked, so this is null when the selection is cleared.
    /// </summary>
    public class CurveSelectionEventArgs : EventArgs
    {
        private Curve mSelectedCurve;
        
        public CurveSelectionEventArgs(Curve selectedCurve)
        {
            mSelectedCurve = selectedCurve;
        }

        public Curve SelectedCurve
        {
            get { return mSelectedCurve; }
        }
    }
    #endregion

    #region CurvesListChangedEventArgs

    public class CurvesListChangedEventArgs : EventArgs
    {
        private Curve mChangedCurve;
        private eChangeMode mMode;
        /// <summary>
        /// Pairs the affected curve with the kind of change (add, remove, modify, show points, show
        /// view, colour) so one CurveListChange handler can dispatch on the mode.
        /// </summary>
        public CurvesListChangedEventArgs(Curve changedCurve, eChangeMode changeMode)
        {
            mChangedCurve = changedCurve;
            mMode = changeMode;
        }

        public Curve ChangedCurve
        {
            get { return mChangedCurve; }
        }

        public eChangeMode ChangedMode
        {
            get { return mMode; }
        }
    }
    #endregion

    #region CurveUpdateEventArgs

    public class CurveUpdateEventArgs : EventArgs
    {
        private Curve mUpdateCurve;
        private eCurveUpdateMode mMode;
        /// <summary>
        /// RaiseCurveUpdate never builds this with a null curve, because it returns early in that
        /// case.
        /// </summary>
        public CurveUpdateEventArgs(Curve updateCurve, eCurveUpdateMode updateMode)
        {
            mUpdateCurve = updateCurve;
            mMode = updateMode;
        }

        public Curve UpdateCurve
        {
            get { return mUpdateCurve; }
        }

        public eCurveUpdateMode Mode
        {
            get { return mMode; }
        }
    }
    #endregion

    #region CurveShowingChangedEventArgs

    public class CurveShowingChangedEventArgs : EventArgs
    {
        private Curve mChangedCurve;
        public CurveShowingChangedEventArgs(Curve changedCurve)
        {
            mChangedCurve = changedCurve;
        }

        public Curve ChangedCurve
        {
            get { return mChangedCurve; }
        }
    }
    #endregion

    #region CurvePointDoubleClickedEventArgs

    public class CurvePointDoubleClickedEventArgs : EventArgs
    {
        private Curve mCurve;
        private int mPointIdx;

        /// <summary>
        /// Stores only the curve and the index; the point itself is looked up on each read of
        /// PointClicked.
        /// </summary>
        public CurvePointDoubleClickedEventArgs(Curve cv, int idx)
        {
            mCurve      = cv;
            mPointIdx   = idx;
        }

        public Curve CurveClicked
        {
            get { return mCurve; }
        }

        public int PointIdx
        {
            get { return mPointIdx; }
        }

        public CurvePoint PointClicked
        {
            get 
            { 
                // An absent curve or an out-of-range index yields null instead of throwing; for
                // example, index 5 on a curve with 5 points returns null.
                if (CurveClicked == null ||
                    mPointIdx < 0 || mPointIdx >= CurveClicked.Points.Count)
                    return null;

                return CurveClicked.Points[mPointIdx];
            }
        }

    }
    #endregion

    #endregion

    
    #region CurveConverts

    /// <summary>
    /// Curve data convertor class. This class manages a conversion using
    /// dot as decimal separator or comma.
    /// </summary>
    public class CurveConverts
    {
        static NumberFormatInfo dotProvider;
        static bool useDot;

        static CurveConverts()
        {
            dotProvider = new NumberFormatInfo();
            useDot = false;

            dotProvider.NumberDecimalSeparator = ".";
            dotProvider.NumberGroupSeparator = " ";
            dotProvider.NumberGroupSizes = new[] { 3 };
        }

        /// <summary>
        /// Null and DBNull give 0. Otherwise the value is parsed with the currently preferred
        /// format, and on failure with the other one. When the fallback succeeds the preference
        /// flips, so later values start with the format that worked. If both attempts fail, the
        /// fallback's exception propagates and the flag is left unchanged.
        /// </summary>
        public static double ToDouble(object value)
        {
            double retVal = 0;

            if (value != null && value != DBNull.Value)
            {
                try
                {
                    if (useDot == true)
                        retVal = Convert.ToDouble(value, dotProvider);
                    else
                        retVal = Convert.ToDouble(value);
                }
                catch
                {
                    if (useDot == true)
                    {
                        retVal = Convert.ToDouble(value);
                        useDot = false;
                    }
                    else
                    {
                        retVal = Convert.ToDouble(value, dotProvider);
                        useDot = true;
                    }
                }
            }

            return retVal;
        }
    }
    #endregion

    #region CurveDocument

    /// <summary>
    /// A class that manages the curves storage and global data for the UserCurveTool application.
    /// </summary>
    public class CurveDocument
    {
        /// <summary>
        /// Supplies the Templates list that FillTemplates puts into the combo box.
        /// </summary>
        TemplateAdapter_MultiLang mTemplateAdapter;
        public TemplateAdapter_MultiLang TemplateAdapter
        {
            get { return mTemplateAdapter; }
        }

        /// <summary>
        /// One generator per document, shared by every GetRandomColor call, so successive curves
        /// get different colours.
        /// </summary>
        Random mRandomGen;
        #region Ctor

        public CurveDocument(TemplateAdapter_MultiLang dtAdapter)
        {
            // A new document starts with no curves and no selection, and raises no events until a
            // caller changes one of these.
            mCurvesList         = new List<Curve>();
            mCurrentSelection   = null;
            mTemplateAdapter    = dtAdapter;
            mRandomGen          = new Random();
        }
        #endregion

        #region Properties
        public static string sTemplateFirstElementName
        {
            // Localized placeholder text that ResetTemplateValuesInCombo puts at index 0, ahead of
            // the real templates.
            get { return LanguageResources.GetString("SelectTemplate"); }
        }

        private Curve mCurrentSelection;
        public Curve CurrentSelection
        {
            get { return mCurrentSelection; }
            set
            {
                // Compares references, so assigning the already selected curve raises nothing;
                // assigning null to a non-null selection raises SelectionChange with a null curve.
                if (mCurrentSelection != value)
                {
                    mCurrentSelection = value;
                    RaiseSelectionChange(mCurrentSelection);
                }
            }
        }

        /// <summary>Contains the list of all curves visible in the view.</summary>
        private List<Curve> mCurvesList;
        public List<Curve> CurvesList
        {
            get
            {
                // Returns the live list itself, so adding or removing through it directly raises
                // none of the CurveListChange events that AddCurve and RemoveCurve raise.
                return mCurvesList;
            }
        }
        #endregion

        #region Events
        public event EventHandler<CurveSelectionEventArgs> SelectionChange;
        public event EventHandler<CurvesListChangedEventArgs> CurveListChange;
        public event EventHandler<CurveUpdateEventArgs> CurveUpdate;

        private void RaiseSelectionChange(Curve selectedCurve)
        {
            // Each raise helper returns when no handler is attached, so firing events is a no-op
            // for a document nobody observes.
            if (SelectionChange == null)    
                return;
            SelectionChange(this, new CurveSelectionEventArgs(selectedCurve));
        }

        /// <summary>
        /// Public so that code outside the document can report a change it made to a curve itself.
        /// </summary>
        public void RaiseCurveListChanged(Curve changedCurve, eChangeMode mode)
        {
            if (CurveListChange == null)    
                return;
            CurveListChange(this, new CurvesListChangedEventArgs(changedCurve, mode));
        }

        private void RaiseCurveUpdate(Curve updateCurve, eCurveUpdateMode mode)
        {
            if (updateCurve == null || CurveUpdate == null)    
                return;
            CurveUpdate(this, new CurveUpdateEventArgs(updateCurve, mode));
        }
        #endregion

        #region New curve methods
        #region NewCurve

        public Curve NewCurve()
        {
            // Uses the localized default name and description; GenerateCurve calls the private
            // overload with its own name and the formula text instead.
            return NewCurve(LanguageResources.GetString("NewCurve"), LanguageResources.GetString("CurveDescription"));
        }

        private Curve NewCurve(string name, string desc)
        {
            // Builds a visible curve with no template, triangle markers and a random colour, plus
            // a hidden shadow curve with X-cross markers and its own colour. The shadow links back
            // through ShadowParent. Modified is cleared only after every property is set, so the
            // new curve starts unmodified whatever those setters did.
            Curve NewCv = new Curve((Template)null, this);
            NewCv.NameLow = name;
            NewCv.Description = desc;
            NewCv.PointSymbol = SymbolType.Triangle;
            NewCv.Color = GetRandomColor();
            NewCv.ShowView = true;

            NewCv.ShadowCurve = new Curve(this);
            NewCv.ShadowCurve.ShadowParent = NewCv;
            NewCv.ShadowCurve.PointSymbol = SymbolType.XCross;
            NewCv.ShadowCurve.Color = GetRandomColor();
            NewCv.ShadowCurve.ShowView = false;
            NewCv.Modified = false;

            return NewCv;
        }

        private Color GetRandomColor()
        {
            // Next(240) returns 0 to 239, so each channel stays below 240 and no curve is drawn in
            // pure white.
            int maxC = 240;
            return Color.FromArgb(mRandomGen.Next(maxC), mRandomGen.Next(maxC), mRandomGen.Next(maxC));
        }
        #endregion

        #region Add curve/Orofile to the list
        public void AddCurve(Curve Cv)
        {
            // No duplicate check: adding the same curve twice stores it twice and raises two eAdd
            // events.
            mCurvesList.Add(Cv);
            RaiseCurveListChanged(Cv, eChangeMode.eAdd);
        }
        #endregion

        #region Modified Curve
        public void ModifiedCurve(Curve Cv)
        {
            RaiseCurveListChanged(Cv, eChangeMode.eModify);
        }
        #endregion

        #region Remove curve/Orofile from the list

        public void RemoveCurve(Curve Cv)
        {
            // Removes the first matching entry, but the eRemove event is raised even when the
            // curve was not in the list.
            mCurvesList.Remove(Cv);
            RaiseCurveListChanged(Cv, eChangeMode.eRemove);
        }
        #endregion
        #endregion

        #region Generate curve
        /// <summary>
        /// Returns -1 when the formula is not valid, -2 when the template argument is not a
        /// Template, -3 when the curve's Template reads back as null after assignment, and 0 after
        /// the curve is added and its shadow is filled and interpolated. The formula must have been
        /// parsed beforehand, because isValid is only set by Parse.
        /// </summary>
        public int GenerateCurve(Formula pFormula, object template, string curveName)
        {
            if (!pFormula.isValid)
                return -1;
            if (!(template is Template))
                return -2;

            string curve = string.Empty;
            if (string.IsNullOrEmpty(curveName))
                curve = LanguageResources.GetString("NewCurve");
            else
                curve = curveName;

            Curve cv = NewCurve(curve, pFormula.Expression);
            cv.Template = template as Template;
            if (cv.Template == null)
                return -3;
            
            bool isReset = false;
            // The reset characteristic flips which side of DMTx uses the formula and which side
            // uses the fixed DMTy value.
            if (pFormula.CurveCharacteristicType == eCurveCharacteristicType.eReset)
                isReset = true;

            XML_CurveDefinitionItem curveDefinition = cv.Template.CurveDefinition;

            // Runs across all ranges, so every point gets a unique tag in generation order, which
            // the point comparison uses to break ties in X.
            int index = 0;
            foreach (Xml_RangeItem range in curveDefinition.Points.Ranges)
            {
                int adjustlast = 0; // Adjust number of points on domain 3.2.1 => 0.2, 0.4, 0.6, 0.8, 1 - to have all the number inside domain 0.2 - 1 = 5 points - not 6!
                // A range counts as last when its end equals the end of the final range. Only then
                // is the divisor Value - 1, so the last sample lands exactly on Iend. Other ranges
                // divide by Value and stop short of their end. For example, with Istart 0.2, Iend
                // 1 and Value 5, the last range gives 0.2, 0.4, 0.6, 0.8, 1, while any other range
                // gives 0.2, 0.36, 0.52, 0.68, 0.84.
                if (range.Iend == curveDefinition.Points.Ranges[curveDefinition.Points.Ranges.Count - 1].Iend)
                    adjustlast = 1;
                for (int i = 0; i < range.Value; i++)
                {
                    double x = 0;
                    x = (double)i / (double)(range.Value - adjustlast);
                    x = x * (range.Iend - range.Istart);
                    x = x + range.Istart;

                    // Q is the independent variable of the expression and is overwritten before
                    // each sample.
                    pFormula.Constants["Q"] = x;
                    double y = 0;
                    // The formula is used when DMT is off, or, for non-reset curves, when x is
                    // below DMTx, or, for reset curves, when x is above DMTx. Otherwise y is the
                    // flat DMTy. For example, with DMTx 10, DMTy 0.05 and a non-reset curve, x =
                    // 20 gives y = 0.05.
                    if (pFormula.DMTstate == false || (isReset == false && (x < pFormula.DMTx)) || 
                        (isReset == true && (x > pFormula.DMTx)))
                    {
                        try
                        {
                            y = pFormula.EvaluateFormula();
                        }
                        catch (Exception)
                        {
                            // A curve can be defined with a division inside. Value 0 is not a valid input.
                            // So when formula is not solvable, we try to recalculate value with Q equal epsilon as min number. 
                            if (x == 1)
                            {
                                // A failure at exactly x = 1 is recorded as positive infinity
                                // without retrying.
                                y = double.PositiveInfinity;
                            }
                            else
                            {
                                // The point keeps its x but takes the value evaluated at the
                                // smallest positive double; if that evaluation also throws, the
                                // exception leaves GenerateCurve before the curve is added.
                                pFormula.Constants["Q"] = double.Epsilon;
                                y = pFormula.EvaluateFormula();
                            }
                        }
                    }
                    else
                    {
                        y = pFormula.DMTy;
                    }
                    cv.Points.Add(new CurvePoint(x, y, index.ToString()));
                    ++index;
                }
            }

            cv.FormulaName = pFormula.Name.ToString();
            // CurvePoint orders by X and then by numeric tag, so samples sharing an X keep their
            // generation order.
            cv.Points.Sort(); // Sort list to have increasing X
            cv.CreationMethod = Curve.CurveCreationMethod.ByFormula;

            // Listeners get the eAdd event before the shadow is filled and interpolated.
            AddCurve(cv);

            // Add all points from curve to shadow
            UpdateCurveShadowAndInterpolate(cv);

            return 0;
        }
        #endregion

        #region UpdateCurveContents
        /// <summary>
        /// The result code from Interpolate is discarded here, so a curve whose shadow cannot be
        /// interpolated is still left with a plain copy of its points.
        /// </summary>
        public void UpdateCurveShadowAndInterpolate(Curve cv)
        {
            // Add all points from curve to shadow
            CopyCurvePointsToShadow(cv);

            // Interpolate point if interpolation is possible - there are more points
            Interpolate(cv);
        }
        #endregion

        #region CopyCurvePointsToShadow
        /// <summary>
        /// Rebuilds the shadow from scratch with new CurvePoint objects, so later changes to shadow
        /// points do not alter the curve's own points. A null curve is ignored, but the curve's
        /// ShadowCurve must already exist.
        /// </summary>
        public void CopyCurvePointsToShadow(Curve cv)
        {
            if (cv == null)
                return;

            cv.ShadowCurve.Points.Clear();

            foreach (CurvePoint cp in cv.Points)
            {
                CurvePoint scp = new CurvePoint(cp.X, cp.Y, cp.Tag);

                cv.ShadowCurve.Points.Add(scp);
            }
        }
        #endregion

        #region ShowCurvePoints
        public void ShowCurvePoints(Curve Cv, bool bState)
        {
            if (Cv == null)
                return;
            // The flag is set before the event, so handlers read the new state from the curve.
            Cv.ShowPoints = bState;
            RaiseCurveListChanged(Cv, eChangeMode.eShowPoints);
        }
        #endregion

        #region ShowView
        public void ShowView(Curve Cv, bool bState)
        {
            if (Cv == null)
                return;
            // As with ShowCurvePoints, the new ShowView value is stored before listeners are
            // notified with eShowView.
            Cv.ShowView = bState;
            RaiseCurveListChanged(Cv, eChangeMode.eShowView);
        }
        #endregion

        #region ChangeCurveColor
        public void ChangeCurveColor(Curve Cv)
        {
            // Only notifies listeners; the caller must already have set the new colour on the
            // curve.
            RaiseCurveListChanged(Cv, eChangeMode.eCurveColorChanged);
        }
        #endregion

        #region CharacteristicChanged
        public int CharacteristicChanged(Curve Cv, int Idx)
        {
            // Accepts 0 to 3 inclusive; any other index returns -1 and leaves SubDomain unchanged.
            if (Idx < 0 || Idx > 3)
                return -1;
            Cv.SubDomain = Idx;
            return 0;
        }
        #endregion

        #region NewFormula
        public Formula NewFormula()
        {
            // A new formula gets the localized default name, an empty expression and isValid false
            // until it is parsed.
            return new Formula() { Name = Formula.mNewFormulaName };
        }
        #endregion

        #region IsInterpolationPossible
        public bool IsInterpolationPossible(Curve cv)
        {
            if (cv == null)
                return false;
            return cv.IsInterpolationPossible;
        }
        #endregion

        #region Interpolate
        /// <summary>
        /// Interpolates the shadow, not the curve itself. Returns -10 without a shadow, -11 when
        /// the shadow cannot be interpolated, and otherwise the shadow's own result code.
        /// </summary>
        public int Interpolate(Curve cv)
        {
            if (cv.ShadowCurve == null)
                return -10;

            if (IsInterpolationPossible(cv.ShadowCurve) == false)
                return -11;

            return cv.ShadowCurve.Interpolate();
        }
        #endregion

        #region SetCurveTemplate
        public int SetCurveTemplate(Curve cv, string templateName)
        {
            // -1 for a null curve or an empty name; otherwise the curve's own lookup result is
            // returned unchanged.
            if (cv == null || string.IsNullOrEmpty(templateName)) {
                return -1;
            }
            return cv.SetTemplateMemberByName(templateName);
        }
        #endregion

        #region FillTemplates
        public void FillTemplates(ComboBox cb)
        {
            if (cb == null)
                return;

            // Resetting first leaves the placeholder at index 0 and selected, so templates are
            // appended after it.
            ResetTemplateValuesInCombo(cb);

            // Redrawing is suspended while the templates are added, and the combo shows each
            // template's Name property.
            cb.BeginUpdate();
            cb.DisplayMember = "Name";
            foreach (Template template in TemplateAdapter.Templates)
            {
                cb.Items.Add(template);
            }
            cb.EndUpdate();

        }

        #region ResetTemplateValuesInCombo

        public void ResetTemplateValuesInCombo(ComboBox cb)
        {
            // Clears every item, including previously added templates, then selects the
            // placeholder; the combo box must not be null.
            cb.Items.Clear();
            cb.Items.Add(sTemplateFirstElementName);
            cb.SelectedIndex = 0;
        }
        #endregion
        #endregion
    }

    #endregion
}
