/*
 * Each class wraps one public int field, so every holder of the same instance shares its value.
 */
namespace IEC103DotNetDriver.Bridge
{
    public class ProgressPtr
    {
        public int m_iProgress;
    }

    public class CancelPtr
    {
        public int m_iCancel;
    }
}
