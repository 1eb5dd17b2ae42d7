using System;

namespace FPN_Editor.Controls
{
    public partial class Popup_ExtRef_Qual : System.Windows.Forms.UserControl
    {

        /// <summary>
        /// The mask is held only in the public check box states.
        /// </summary>
        public Popup_ExtRef_Qual()
        {
            InitializeComponent();
        }

        private void AcceptButton_Click(object sender, EventArgs e)
        {
            // None of this is necessary as dialogResult set to OK
        }



    }

}
