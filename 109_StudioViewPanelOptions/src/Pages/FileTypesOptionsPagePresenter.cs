/*
 * Declares a presenter over an IView that adds no members of its own and only passes its view to
 * the GenericPresenter base constructor.
 */
using Melrovex.Globalization;
using Studio.Data.Facade.FilesManagement;
using Studio.Infrastructure;
using Studio.MsgBox;
using Studio.View.Library;
using System.Windows.Forms;

namespace Studio.View.Panel.Options.Pages
{
    class FileTypesOptionsPagePresenter : GenericPresenter<Studio.View.Library.IView>
    {
        public FileTypesOptionsPagePresenter(IView view) : base(view)
        {
        }
    }
}
