using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Xml.Linq;

namespace SclMng.Core
{
    /// <summary>
    /// Common base for logical-node wrappers: each subclass must provide DOI adding and listing,
    /// and the link to its node type is resolved by element name.
    /// </summary>
    public abstract class LNBase : SclElement
    {
        /// <summary>
        /// These fields are never assigned in the shown constructors, which pass every value to the
        /// base class.
        /// </summary>
        private SclElementMng sclMng;
        private XElement xelement;
        private List<SclAttributeDefinition> sclAttributeDefinition;
        private bool createXElement;
        private SclElement sclElement;
        private SclPosition positionReference;

        /// <summary>
        /// Implementations create the `DOI` from a name alone, placed relative to an optional typed
        /// reference.
        /// </summary>
        public abstract DOI AddDOI(string name, DOI reference = null, SclPosition positionReference = SclPosition.After);

        public abstract ReadOnlyCollection<DOI> GetDOIs();


        #region **** GetSclParent ****
        /// <summary>
        /// Returns the parent `LNodeType`.
        /// </summary>
        public LNodeType GetLinkedLNodeType()
        {
            // Null when no `LNodeType` link was recorded, for example when BuildExtension found no
            // type with a matching id.
            return GetSclElemLink(SclDef.SCL_E_LNodeType) as LNodeType;
        }
        #endregion
        #region **** Constructors ****
        /// <summary>
        /// Initialize a new instance of the `LNBase` class.
        /// </summary>
        /// <param name="sclMng">The manager.</param>
        /// <param name="parent">The parent element.</param>
        /// <param name="xelement">The element.</param>
        /// <param name="sclAttributeDefinition">The list of class members bound to SCL attributes (used to load or create attributes as needed).</param>
        /// <param name="createXElement">If `true`, the element is to be created.</param>
        /// <param name="reference">The element to use to position the new element.</param>
        /// <param name="positionReference">The position of the new element relative to the reference element.</param>
        public LNBase(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null, bool createXElement = false, LN reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
            : base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, (reference != null) ? reference : referenceNoTyped, positionReference)
        {
        }
        /// <summary>
        /// Initialize a new instance of the `LNBase` class.
        /// </summary>
        /// <param name="sclMng">The manager.</param>
        /// <param name="parent">The parent element.</param>
        /// <param name="xelement">The element.</param>
        /// <param name="sclAttributeDefinition">The list of class members bound to SCL attributes (used to load or create attributes as needed).</param>
        /// <param name="createXElement">If `true`, the element is to be created.</param>
        /// <param name="reference">The element to use to position the new element.</param>
        /// <param name="positionReference">The position of the new element relative to the reference element.</param>
        public LNBase(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null, bool createXElement = false, LN0 reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
            : base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, (reference != null) ? reference : referenceNoTyped, positionReference)
        {
        }
        /// <summary>
        /// Initialize a new instance of the `LNBase` class.
        /// </summary>
        /// <param name="sclMng">The manager.</param>
        /// <param name="parent">The parent element.</param>
        /// <param name="xelement">The element.</param>
        /// <param name="sclAttributeDefinition">The list of class members bound to SCL attributes (used to load or create attributes as needed).</param>
        /// <param name="createXElement">If `true`, the element is to be created.</param>
        /// <param name="reference">The element to use to position the new element.</param>
        /// <param name="positionReference">The position of the new element relative to the reference element.</param>
        public LNBase(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null, bool createXElement = false, SclElement reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
            : base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, (reference != null) ? reference : referenceNoTyped, positionReference)
        {
        }
        #endregion
    }
}
