using System;

namespace Studio.Tools.CCT.View.Abstract
{
    /// <summary>
    /// Tells which element (a curve) a view changed, and how.
    /// </summary>
    public class DataModificationArgs : EventArgs
    {
        public DataModificationArgs(object element, eDataModificationMode mode)
        {
            Element = element;
            Mode = mode;
        }

        public object Element { get; private set; }
        public eDataModificationMode Mode { get; private set; }
    }
}
