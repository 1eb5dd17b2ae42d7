/*
 * Abstract base for named data types that keep their members both as a list and as a name lookup.
 * Its in-use flag spreads down to member types when it is set.
 */
using System.Collections.Generic;

namespace DataModel.iec61850
{
    #region Nested type: DataTypeNode

    public abstract class DataTypeNode : SCLNode
    {
        #region Fields

        protected bool m_InUse = false;

        #endregion

        #region Constructors

        protected DataTypeNode() { }

        #endregion

        #region Properties

        public string Id { get; set; }
        public List<TypeMember> MembersList { get; set; }
        public Dictionary<string, TypeMember> Members { get; set; }
        public bool InUse
        {
            get => m_InUse;
            set
            {
                m_InUse = value;
                // Clearing the flag stops here, so member types stay marked; only setting it to
                // true walks the members.
                if (!m_InUse)
                {
                    return;
                }
                if (MembersList == null || MembersList.Count == 0)
                {
                    return;
                }
                for (int i = MembersList.Count, iI = 0; iI < i; iI++)
                {
                    TypeMember member = MembersList[iI];
                    if (member != null)
                    {
                        // Null members and members without a type object are skipped. Each type
                        // found is marked in use through its own InUse setter.
                        if (member.TypeObj != null)
                        {
                            member.TypeObj.InUse = true;
                        }
                    }
                }
            }
        }

        #endregion
    }
    #endregion
}
