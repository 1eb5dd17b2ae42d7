/*
 * Abstract base for device connections: subclasses copy their settings to and from an
 * IConnectionParameters object, while this class supplies the protocol type, port type, default
 * flag, credentials and a type id that folds in the protocol. The protocol type follows the parent
 * whenever the parent carries one, and marking a connection default pushes its port type up to the
 * owning DataDevice three levels above.
 */
using System;
using System.Globalization;

namespace Studio.Data.Model.Configuration
{
    public abstract class DataConnection : AbstractDatabaseElement, IProtocolType, IIsDefault
    {
        protected PortTypeEnum mPortType;
        private bool mIsDefault;

        public abstract void CopyToConnectionParameters(IConnectionParameters connParams);

        public abstract void CopyFromConnectionParameters(IConnectionParameters connParams);

        #region IProtocolType Members

        [Comparable("ProtocolType")]
        public int ProtocolType
        {
            get
            {
                // A parent that has a protocol type wins; ContructProtocolType only applies when
                // the parent lacks one, including a connection with no parent.
                if (this.Parent != null && this.Parent is IProtocolType)
                {
                    return (this.Parent as IProtocolType).ProtocolType;
                }

                return ContructProtocolType;
            }
        }

        public int ContructProtocolType
        {
            get;
            set;
        }

        #endregion

        #region Methods


        protected DataConnection(long id, string name, string description, IElement parent)
            : base(id, name, description, parent)
        {
            this.Elements = new DataConnectionElements(this);
        }

        protected DataConnection(IElement parent)
            : this(-1, string.Empty, string.Empty, parent)
        {
        }

        public virtual PortTypeEnum PortType
        {
            get
            {
                return this.mPortType;
            }

            set
            {
                this.mPortType = value;
            }
        }

        public virtual bool IsDefault
        {
            get
            {
                return this.mIsDefault;
            }

            set
            {
                this.mIsDefault = value;

                // Only setting true propagates; setting false leaves the device's
                // DefaultConnectionPortType as it was, and since the current PortType is copied,
                // PortType must be set before IsDefault.
                if (this.mIsDefault)
                {
                    // A missing ancestor at any of the three levels, or a great-grandparent that
                    // is not a device, ends the setter after the flag is already stored.
                    if (Parent == null)
                    {
                        return;
                    }

                    if (Parent.Parent == null)
                    {
                        return;
                    }

                    if (Parent.Parent.Parent == null)
                    {
                        return;
                    }

                    if (!(Parent.Parent.Parent is DataDevice))
                    {
                        return;
                    }

                    (Parent.Parent.Parent as DataDevice).DefaultConnectionPortType = this.PortType;
                }
            }
        }
        #endregion

        #region AbstractDatabaseElement Members
        [Comparable("TypeId")]
        public override string TypeId
        {
            get
            {
                // With base TypeId "Conn" and ProtocolType 3 the result is "Conn,3", so
                // connections of one class but different protocols get different type ids.
                return String.Format(
                    CultureInfo.InvariantCulture,
                    "{0},{1}",
                    base.TypeId,
                    this.ProtocolType);
            }
        }

        public string Password
        {
            get;
            set;
        }

        public string Username
        {
            get;
            set;
        }

        #endregion
    }
}
