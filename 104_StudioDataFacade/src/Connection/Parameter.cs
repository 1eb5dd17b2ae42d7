/*
 * Fixed description of one parameter, with id, resource key, editability and numeric bounds set
 * once in the constructor. Type gives the enum as its int value, and Name looks up the localized
 * text for RawName on every read, so it follows the current language.
 */
using System;
using Melrovex.Globalization;

namespace Studio.Data.Facade.Connection
{
    public class Parameter
    {
        public Parameter(int id, string rawName, ParameterTypeEnum type, bool isEditable, double minValue, double maxValue)
        {
            this.Id = id;
            this.RawName = rawName;
            this.IsEditable = isEditable;
            // Bounds are stored as given; nothing checks that minValue is not above maxValue.
            this.Minimum = minValue;
            this.Maximum = maxValue;
            this.RawType = type;
        }

        private ParameterTypeEnum RawType { get; set; }
        public int Id { get; private set; }
        public bool IsEditable { get; private set; }
        public string RawName { get; private set; }
        public double Minimum { get; private set; }
        public double Maximum { get; private set; }
        public int Type { get { return Convert.ToInt32(this.RawType); } }
        public string Name { get { return LanguageResources.GetString(this.RawName); } }
    }
}
