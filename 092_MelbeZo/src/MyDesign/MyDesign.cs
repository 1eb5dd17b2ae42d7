/*
 * Provides a Syncfusion diagram control that draws through a MyView, starts with 60 by 60 grid
 * spacing, and hands each key-down event to KeyShiftRequired subscribers.
 */
using System;
using System.Windows.Forms;

using Syncfusion.Windows.Forms.Diagram.Controls;

namespace MyDesign
{
    class MyDesign : Diagram
    {
        public override Syncfusion.Windows.Forms.Diagram.View CreateView()
        {
            return new MyView();
        }

        public MyDesign()
        {
            // Default the cell size to 60x60
            View.Grid.HorizontalSpacing = 60;
            View.Grid.VerticalSpacing = 60;
            
        }
        
        public event EventHandler<KeyEventArgs> KeyShiftRequired;
        /// <summary>
        /// Base key handling is never invoked here, so with no subscriber a key press does nothing
        /// in this override.
        /// </summary>
        protected override void OnKeyDown(KeyEventArgs e)
        {
            
            if (this.KeyShiftRequired != null)
            {
                KeyShiftRequired(this, e);
            }
        }
    }
}
