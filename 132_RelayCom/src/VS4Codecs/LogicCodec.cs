using RelayCom.VepsetStack;

namespace RelayCom.VS4Codecs
{
    /// <summary>
    /// Names and compatibility of the logic items of two configurations.
    /// </summary>
    public static class LogicCodec
    {
        public static readonly string[] LogicElementsPrefixes = { "OMC_LMatrix", "OMC_Log", "OMCB_LMatrix", "OMCB_Log" };

        /// <summary>
        /// Logic can be converted when both sides have the logic view; the OMC logic values when
        /// both have the OMC logic items; the power logic when both have the advanced logic view.
        /// </summary>
        public static bool IsLogicCompatible(ParameterDB destination, ParameterDB source, out bool isLogicOMCsCompatible, out bool isPowerLogicCompatible)
        {
            isLogicOMCsCompatible = isPowerLogicCompatible = false;
            if (destination == null || source == null)
            {
                return false;
            }

            bool compatible = (destination.FindMenu("VS_Logic") != null) == (source.FindMenu("VS_Logic") != null);
            isLogicOMCsCompatible = compatible && HasOmcLogic(destination) == HasOmcLogic(source);
            isPowerLogicCompatible = compatible && (destination.FindMenu("VS_AdvancedLogic") != null) == (source.FindMenu("VS_AdvancedLogic") != null);
            return compatible;
        }

        private static bool HasOmcLogic(ParameterDB parameterDb)
        {
            foreach (var item in parameterDb.GetAllDbItems())
            {
                foreach (var prefix in LogicElementsPrefixes)
                {
                    if (item.ItemName.StartsWith(prefix))
                    {
                        return true;
                    }
                }
            }

            return false;
        }
    }
}
