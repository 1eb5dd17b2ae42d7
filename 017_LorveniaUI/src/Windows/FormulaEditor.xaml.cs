/*
 * Code-behind for the formula editor window, which builds its XAML content and moves keyboard
 * focus to the formula field on initialization.
 */
using Lorvenia.MVVM.Interface.Base;
using Lorvenia.MVVM.Interface.Views;
using System;
using System.Windows;

namespace Lorvenia.UI.Windows
{
    public partial class FormulaEditor : ZallanexWindow, IClosable, IEditorView
    {
        public FormulaEditor()
        {
            InitializeComponent();
        }

        private void FormulaEditor_OnInitialized(object sender, EventArgs e)
        {
            // Puts keyboard focus on the element named Formula, so the user can type without
            // clicking first.
            Formula.Focus();
        }
    }
}
