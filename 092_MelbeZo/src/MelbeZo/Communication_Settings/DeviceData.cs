/*
 * Groups a device's identifying text with its box mode, voltage-check flag, zone and protected
 * phase; as a struct it is copied on assignment.
 */
using MelbeZo.Globals;

namespace MelbeZo.Communication_Settings
{
    public struct DeviceData
    {
        public string strModelNo;

        public string strSerialNo;

        public string strDescription;

        public string strVersion;

        public teP746Mode eP746Mode;

        public bool bVoltageCheck;

        public teZoneType eZoneType;

        public teProtectedPhase eProtectedPhase;
    }
}
