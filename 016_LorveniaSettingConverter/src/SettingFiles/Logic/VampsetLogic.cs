/*
 * Keeps references to the logic-related parameters of a settings file: one logic matrix parameter,
 * a list of redirect signals and a list of info parameters. Reset writes default values into each
 * one's "Value" vector in place, and parameters without that vector are skipped. SetLogicMatrix
 * also derives ExtendedMode from the matrix's value count, while Clear drops every reference and
 * the mode.
 */
using System.Collections.Generic;

namespace Lorvenia.SettingConverter.SettingFiles.Logic
{
    public class VampsetLogic
    {
        private readonly List<VampsetFileParameter> redirectSignals = new List<VampsetFileParameter>();
        private readonly List<VampsetFileParameter> infos = new List<VampsetFileParameter>();
        private VampsetFileParameter logicMatrix;

        public IReadOnlyList<VampsetFileParameter> RedirectSignals => redirectSignals;

        public IReadOnlyList<VampsetFileParameter> Infos => infos;
            
        /// <summary>
        /// Set only by SetLogicMatrix: 241 values give true, and 240 give false.
        /// </summary>
        public bool ExtendedMode { get; private set; }

        public VampsetLogic()
        {
        }

        public void Clear()
        {
            logicMatrix = null;
            redirectSignals.Clear();
            infos.Clear();
            ExtendedMode = false;
        }

        public void Reset()
        {
            if (logicMatrix != null)
            {
                SettingVectorProperty value = logicMatrix.GetVectorProperty("Value");
                if (value != null)
                {
                    // Every entry is zeroed first, then entry 0 alone gets the fixed value 65282.
                    value.SetValues("0");
                    value.SetValue(0, 65282.ToString());
                }
            }

            // Signals are numbered from 0 in the order they were added; the counter advances only
            // for signals that have a Value vector, so one without it does not use up a number.
            int redirectIndex = 0;
            foreach (VampsetFileParameter signal in redirectSignals)
            {
                SettingVectorProperty value = signal.GetVectorProperty("Value");
                if (value != null)
                {
                    value.SetValue(0, (redirectIndex++).ToString());
                }
            }

            foreach (VampsetFileParameter logicInfo in infos)
            {
                SettingVectorProperty value = logicInfo.GetVectorProperty("Value");
                if (value != null)
                {
                    // Each info's first entry becomes a single space.
                    value.SetValue(0, " ");
                }
            }
        }

        public void SetLogicMatrix(VampsetFileParameter parameter)
        {
            // Passing null clears the reference but leaves ExtendedMode at its earlier value.
            logicMatrix = parameter;
            if (logicMatrix != null)
            {
                SettingVectorProperty value = logicMatrix.GetVectorProperty("Value");
                if (value != null)
                {
                    ExtendedMode = value.Values.Count > 240;
                }
            }
        }

        public void AddRedirectSignal(VampsetFileParameter parameter)
        {
            redirectSignals.Add(parameter);
        }

        public void AddInfo(VampsetFileParameter parameter)
        {
            infos.Add(parameter);
        }
    }
}
