/*
 * Writes a user CSV point as X and Y in current-culture number text, joined by that culture's list
 * separator. For example, it gives "1,5;2" where the decimal mark is a comma and the list
 * separator a semicolon.
 */
#region NameSpaces
using System.Windows.Forms;
using Studio.Tools.CCT.Data.FileOperations.Abstracts;
using UserCurveTool.Languages;
using Studio.Tools.CCT.Data.FileOperations.Interfaces;
#endregion

namespace Studio.Tools.CCT.Data.FileOperations
{
    public class SaveUserCSV_Strategy : SaveCurveCSV, ISaveCurveStrategy
    {
        protected override string GetDataLine(CurvePoint cp)
        {
            if (cp == null)
                return string.Empty;

            return (cp.X.ToString() + System.Threading.Thread.CurrentThread.CurrentCulture.TextInfo.ListSeparator + cp.Y.ToString());
        }
    }
}
