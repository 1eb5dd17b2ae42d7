/*
 * Event data holding a single InformOnUpdateKind, fixed at construction in a readonly field and
 * exposed through Kind.
 */
using System;

namespace JaldeMex.SoftwareUpdate
{
    public class InformOnUpdateEventArgs : EventArgs
    {
        private readonly InformOnUpdateKind kind;

        public InformOnUpdateEventArgs(InformOnUpdateKind kind)
        {
            this.kind = kind;
        }

        public InformOnUpdateKind Kind
        {
            get
            {
                return kind;
            }
        }
    }
}
