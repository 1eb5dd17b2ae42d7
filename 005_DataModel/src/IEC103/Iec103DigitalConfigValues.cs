/*
 * Holds one side's digital IEC-103 values: event flags and one data item. Each boolean property
 * reads one flag, and its setter replaces Flags with the value returned by the matching Set
 * method.
 */
using DataModel.G5.IEC103;

namespace DataModel.IEC103
{
    public class Iec103DigitalConfigValues : Iec103DataConfigValues
    {
        public EventFlags Flags { get; set; }
        public Iec103DataItem DataItem { get; set; }
        public bool GeneralInterrogationFlag
        {
            get => Flags.GeneralInterrogationFlag;
            set => Flags = Flags.SetGeneralInterrogationFlag(value);
        }

        public bool EventFlag
        {
            get => Flags.EventFlag;
            set => Flags = Flags.SetEventFlag(value);
        }

        public bool ControlFlag
        {
            get => Flags.ControlFlag;
            set => Flags = Flags.SetControlFlag(value);
        }
        
    }
}
