/*
 * Holds one side's analog IEC-103 values: an ASDU with its description text, and a list of data
 * items that the constructor starts empty.
 */
using System.Collections.Generic;
using VelraBex.Common.Extensions;

namespace DataModel.IEC103
{
    public class Iec103AnalogConfigValues : Iec103DataConfigValues
    {
        public Iec103AnalogConfigValues()
        {
            DataItems = new List<Iec103DataItem>();
        }
        public Iec103Constants.ASDU ASDU { get; set; }
        public string ASDUString => ASDU.GetDescription();
        public List<Iec103DataItem> DataItems { get; set; }
    }
}
