using System.Drawing;
using MelbeZo.Properties;

namespace MelbeZo.Globals
{
    /// <summary>The symbol and status bitmaps, taken once from the resources by InitBitmapCollection.</summary>
    public static class BMP
    {
        public static Bitmap BG_CB_ALARM, BG_CB_NOT_READY_AND_CLOSED, BG_CB_NOT_READY_AND_OPEN, BG_CB_READY_AND_CLOSED, BG_CB_READY_AND_OPEN,
            BG_CT_ERROR, BG_CT_HEALTHY, BG_Q_ALARM, BG_Q_CLOSED, BG_Q_OPEN,
            FG_CB_ALARM, FG_CB_CLOSED, FG_CB_CLOSED_UNHEALTHY, FG_CB_OPEN, FG_CB_OPEN_UNHEALTHY,
            FG_CT_ERROR, FG_CT_HEALTHY, FG_Q_ALARM, FG_Q_CLOSED, FG_Q_OPEN,
            STATUS_ACTIVE, STATUS_DISABLED, STATUS_NOT_ACTIVE, TB_FEEDER, TB_INVERTED_FEEDER;

        public static void InitBitmapCollection()
        {
            BG_CB_ALARM = Resources.CB_ALARM;
            BG_CB_NOT_READY_AND_CLOSED = Resources.BG_CB_CLOSED_NOT_READY;
            BG_CB_NOT_READY_AND_OPEN = Resources.BG_CB_OPEN_NOT_READY;
            BG_CB_READY_AND_CLOSED = Resources.BG_CB_CLOSED_READY;
            BG_CB_READY_AND_OPEN = Resources.BG_CB_OPEN_READY;
            BG_CT_ERROR = Resources.BG_CT_ERROR;
            BG_CT_HEALTHY = Resources.BG_CT_HEALTHY;
            BG_Q_ALARM = Resources.Q_ALARM;
            BG_Q_CLOSED = Resources.BG_Q_CLOSED;
            BG_Q_OPEN = Resources.BG_Q_OPEN;
            FG_CB_ALARM = Resources.CB_ALARM;
            FG_CB_CLOSED = Resources.FG_CB_CLOSED;
            FG_CB_CLOSED_UNHEALTHY = Resources.FG_CB_CLOSED_UNHEALTHY;
            FG_CB_OPEN = Resources.FG_CB_OPEN;
            FG_CB_OPEN_UNHEALTHY = Resources.FG_CB_OPEN_UNHEALTHY;
            FG_CT_ERROR = Resources.FG_CT_ERROR;
            FG_CT_HEALTHY = Resources.FG_CT_HEALTHY;
            FG_Q_ALARM = Resources.Q_ALARM;
            FG_Q_CLOSED = Resources.FG_Q_CLOSED;
            FG_Q_OPEN = Resources.FG_Q_OPEN;
            STATUS_ACTIVE = Resources.Status_Green;
            STATUS_DISABLED = Resources.Status_Gray;
            STATUS_NOT_ACTIVE = Resources.Status_Red;
            TB_FEEDER = Resources.FEEDER;
            TB_INVERTED_FEEDER = Resources.INVERTED_FEEDER;
        }
    }
}
