using System;
using System.ComponentModel;
using System.Windows.Forms;
using Studio.Data.Driver.Courier;
using Studio.Data.Driver.File;
using Studio.Data.Library;
using System.IO;
using Studio.Data.Model.Configuration;
using Studio.View.Module.Document.ReadoutDocument;
using Studio.Data.Model;
using System.Drawing;

namespace Studio.View.Module.Courier.Documents.Readout
{
    /// <summary>
    /// Readout document for Courier devices; addresses are shown as two hex column and row bytes.
    /// </summary>
    public class CourierReadoutDocument : DocumentReadout
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Initializes a new instance of the <see cref="CourierReadoutDocument"/> class.
        /// </summary>
        public CourierReadoutDocument()
        {
            // Set before InitializeComponent, so loading data opens a connection to the device
            // first.
            Presenter.EstablishConnectionOnLoadData = true;
            InitializeComponent();
            HideGroupColumn = true;
        }

        /// <summary>
        /// Occurs when set file proxy.
        /// </summary>
        /// <param name="proxy">The proxy.</param>
        protected override void OnSetFileProxy(IFileProxy proxy)
        {
            int protocolType = proxy.ProtocolType;
            DataDevice device = proxy.TypedData.GetFirstParentByType<DataDevice>();
            if (device != null)
            {
                // The readout wrapper is only replaced when the file belongs to a device;
                // otherwise any earlier wrapper is kept and the base call still runs.
                Presenter.ReadoutFileWrapper = new ACourierReadoutFile();
                Presenter.ReadoutFileWrapper.FilePath = Path.GetDirectoryName(proxy.Path);
                Presenter.ReadoutFileWrapper.FileName = Path.GetFileName(proxy.Path);
                Presenter.ReadoutFileWrapper.Language = device.Language;
                Presenter.ReadoutFileWrapper.Model = device.Model;
                // ModelID is always forced to -1 here, whatever the device reports.
                Presenter.ReadoutFileWrapper.ModelID = -1;
                Presenter.ReadoutFileWrapper.Type = device.Type;
            }
            base.OnSetFileProxy(proxy);
        }

        /// <summary>
        /// Gets the address as a string from a specific row and column.
        /// </summary>
        /// <param name="column">The column.</param>
        /// <param name="row">The row.</param>
        /// <returns>The string.</returns>
        protected override string OnGetAddressStr(int column, int row)
        {
            // Two-digit uppercase hex with a dot, for example column 10, row 3 gives "0A.03".
            return string.Format("{0:X2}.{1:X2}", column, row);
        }

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                    components.Dispose();
            }

            base.Dispose(disposing);
        }

        #region Component Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Text = "IEC103ReadoutDocument";
        }

        #endregion Component Designer generated code
    }
}
