/*
 * Holds an ArrayList of context parameters, stored by reference as given and exposed through a
 * getter-only property. SettingsDocumentContextMenu.RunTask takes it as its argument.
 */
using System.Collections;

namespace Studio.View.Module.Document.SettingsDocumentMenus.Params
{
    public class SettingsDocumentContextParams
    {
        private ArrayList mContextParamsCollection;
        public ArrayList ContextParamsCollection
        {
            get
            {
                return this.mContextParamsCollection;
            }
        }
        public SettingsDocumentContextParams(ArrayList contextParamsCollection)
        {
            this.mContextParamsCollection = contextParamsCollection;

        }
    }
}
