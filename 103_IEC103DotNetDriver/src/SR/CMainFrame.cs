/*
 * Declares an empty class; CP6App creates one instance in InitInstance.
 */
namespace IEC103DotNetDriver.SR
{
    internal class CMainFrame
    {
    }
}
