/*
 * State of one matrix connection. Three states carry readable Description text, while Unknown, the
 * 0 default, has none.
 */
#region ========================================================================= USING =====================================
using System.ComponentModel;
#endregion

namespace Lorvenia.SettingConverter.SettingFiles.Matrices
{
    public enum MatrixConnectionType
    {
        Unknown,

        [Description("Not Connected")]
        NotConnected,

        [Description("Connected")]
        Connected,

        [Description("Connected And Latched")]
        ConnectedAndLatched
    }
}
