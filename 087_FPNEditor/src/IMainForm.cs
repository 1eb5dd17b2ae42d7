/*
 * Declares two mode enums and the contract a main window implements, exposing its menu strip,
 * status text and title to other code.
 */
namespace FPN_Editor
{
    public enum ChangeIEDModeEnum
    {
        VirtualIED,
        PhysicalIED
    }

    public enum FpnViewModeEnum
    {
        Map,
        Compare
    }

    public interface IMainForm
    {
        System.Windows.Forms.MenuStrip TheMenuStrip { get; }

        void UpdatePrimaryStatus(string msg);

        void ResetStatus();

        void UpdateTitle();
    }
}
