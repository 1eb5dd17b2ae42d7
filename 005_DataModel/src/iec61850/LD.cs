/*
 * One logical device holding its LNs and an LN0. It answers queries for the LNs that carry a
 * control model, an LN by name, the LN an FCDA points to, and the LNs of a given type.
 */
using System.Collections.Generic;
using System.Linq;

namespace DataModel.iec61850
{
    public class LD
    {
        #region Constructors

        public LD() { }

        #endregion

        #region Properties

        public List<LN> LNs { get; } = new List<LN>();

        public string Name { get; set; }
        public LN0 LN0 { get; set; }

        #endregion

        #region Methods

        public IEnumerable<LN> GetControlObjects()
        {
            // The filter is lazy and runs only when the result is enumerated. An LN qualifies at
            // the first DO type that has a ctlModel member. The first member whose type is not a
            // DOType rejects the whole LN without checking later members.
            return LNs.Where(ln =>
            {
                if (ln.TypeObj == null)
                {
                    return false;
                }
                foreach (TypeMember member in ln.TypeObj.MembersList)
                {
                    DOType doType = member.TypeObj as DOType;
                    if (doType == null)
                    {
                        return false;
                    }
                    if (doType.MembersList.FirstOrDefault(x => x.Name == "ctlModel") != null)
                    {
                        return true;
                    }
                }
                return false;
            });
        }

        public LN GetLNByName(string name)
        {
            return LNs.FirstOrDefault(x => x.Name == name);
        }

        public LN GetLN(FCDA fcda)
        {
            return LNs.FirstOrDefault(ln =>
                {
                    // Compares the FCDA's LD instance with each LN's parent name, so every LN
                    // needs Parent set.
                    if (fcda.LdInst == ln.Parent.Name &&
                        fcda.LnPrefix == ln.LnPrefix &&
                        fcda.LnClass == ln.LnClass &&
                        fcda.LnInst == ln.LnInst)
                    {
                        return true;
                    }
                    return false;
                }
            );
        }

        public IEnumerable<LN> GetLNsForType(LNodeType lnodeType)
        {
            // Matches by reference to the same LNodeType object.
            return LNs.Where(x => x.TypeObj == lnodeType);
        }
        #endregion
    }
}
