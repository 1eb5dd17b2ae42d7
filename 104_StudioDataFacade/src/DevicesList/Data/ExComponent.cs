using System;

namespace Studio.Data.Facade.DevicesList.Data
{
    /// <summary>
    /// A base composite Class for the Serializable component.
    /// </summary>
    public abstract class ExComponent
    {
        /// <summary>
        /// Every serializable node overrides this; calling the base version throws.
        /// </summary>
        public virtual void Serialize()
        {
			// throws an ex if we didn't use the specific Serialize() method in the child class
            throw new NotImplementedException();
        }
    }
}
