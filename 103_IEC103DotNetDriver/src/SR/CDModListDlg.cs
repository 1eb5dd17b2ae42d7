/*
 * Declares an empty internal class with no fields or methods.
 */
namespace IEC103DotNetDriver.SR
{
    internal class CDModListDlg
    {
    }
}
