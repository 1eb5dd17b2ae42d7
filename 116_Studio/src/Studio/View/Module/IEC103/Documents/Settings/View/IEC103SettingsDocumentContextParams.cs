/*
 * Pairs a command value with one device. The constructor wraps the device in a single-element
 * ArrayList for the base parameters and keeps the command for the read-only ContextCommand
 * property.
 */
using System.Collections;
using Studio.View.Module.Document.SettingsDocumentMenus.Params;

namespace Studio.View.Module.IEC103.Documents.Settings.View
{
    public class IEC103SettingsDocumentContextParams : SettingsDocumentContextParams
    {
        public enum IEC103ContextCommand
        {
            iccSetDevice
        }

        private IEC103ContextCommand mContextCommand;

        public IEC103ContextCommand ContextCommand { get { return mContextCommand; } }

        public IEC103SettingsDocumentContextParams(IEC103ContextCommand contextCommand, Studio.Data.Model.Configuration.DataDevice device)
            : base(new ArrayList { device })
        {
            mContextCommand = contextCommand;
        }
    }
}
