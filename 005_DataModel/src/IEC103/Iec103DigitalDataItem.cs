/*
 * Digital data point whose event flags are exposed as three booleans.
 */
using DataModel.G5.IEC103;

namespace DataModel.IEC103
{
    public class Iec103DigitalDataItem : Iec103DataItem
    {
        public EventFlags Flags { get; set; }

        public bool GeneralInterrogationFlag
        {
            get
            { return Flags.GeneralInterrogationFlag; }
            // Each setter stores the result of the matching Set call, replacing Flags rather than
            // changing it in place.
            set
            { Flags = Flags.SetGeneralInterrogationFlag(value); }
        }
        public bool EventFlag
        {
            get
            { return Flags.EventFlag; }
            set
            { Flags = Flags.SetEventFlag(value); }
        }
        public bool ControlFlag
        {
            get
            { return Flags.ControlFlag; }
            set
            { Flags = Flags.SetControlFlag(value); }
        }
    }
}
