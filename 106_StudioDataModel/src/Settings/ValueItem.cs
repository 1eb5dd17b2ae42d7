/*
 * Exportable value item with a fixed index and settable operator and class names.
 */
using System;

namespace Studio.Data.Model.Settings
{
    public class ValueItem
    {
        /// <summary>
        /// The only public constructor; both names start empty rather than null.
        /// </summary>
        public ValueItem(int index) : this(index, string.Empty, string.Empty) { }
        
        private ValueItem(int index, string operatorName, string className)
        {
            this.Index = index;
            this.OperatorName = operatorName;
            this.ClassName = className;
        }
        //------------------------------------------------------------
        public Int32 Index { get; private set; }
        public string OperatorName { get; set; }
        public string ClassName { get; set; }
    }
}
