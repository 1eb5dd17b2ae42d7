/*
 * Mutable data holder describing one editable value. Its bounds, step and unit are kept as
 * strings, while the edited value itself is a double.
 */
using System;
using System.Collections.Generic;

namespace Studio.Data.Model
{
    public sealed class DVEntryEditData
    {
        #region Public Properties

        public int Type { get; set; }
       
        public int Index { get; set; }
        
        public string Name { get; set; }

        public string ActiveValue { get; set; }

        public string Minimum { get; set; }

        public string Maximum { get; set; }

        public string Increment { get; set; }

        public string Unit { get; set; }
        
        public string MasterTE { get; set; }
        
        public bool MasterTEAvailable { get; set; }

        public bool BlockingPossible { get; set; }

        public bool Blocked { get; set; }

        public bool Readonly { get; set; }
        		
		public double EditableValue { get; set; }

        #endregion

        #region Public Variables

        /// <summary>
        /// Public fields rather than properties; the active selection index starts at 0.
        /// </summary>
        public int ValueSelectionActiveIndex = 0;

        /// <summary>
        /// Stays null until a caller supplies a selection list, so readers must check it before
        /// use.
        /// </summary>
        public Dictionary<int, string> ValueSelection = null;
        #endregion
    }
}
