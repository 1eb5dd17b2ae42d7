using System;
using Studio.Globalization;

namespace Studio.Data.Model
{
    /// <summary>
    /// Base system element interface.
    /// </summary>
    public interface IElement : IVisitable, ICloneable, IHostStorage, IDisposable
    {
        /// <summary>
        /// System wide element Id.
        /// </summary>
        Guid Id { get; }
        /// <summary>
        /// Type Id for the specific element shared across the system.
        /// </summary>
        string TypeId { get; }
        /// <summary>
        /// Readable name of the element.
        /// </summary>
        string Name { get; set; }
        /// <summary>
        /// Readable full name including parent.
        /// </summary>
        string FullName { get; }
        /// <summary>
        /// Element description.
        /// </summary>
        string Description { get; set; }
        /// <summary>
        /// Reserved for future usage.
        /// </summary>
        int ACLevel { get; set; }
        /// <summary>
        /// Parent element.
        /// </summary>
        IElement Parent { get; set; }
        /// <summary>
        /// Writable collection of children.
        /// </summary>
        IElementCollection Elements { get; }
        /// <summary>
        /// Clone the element and the hierarchy.
        /// </summary>
        /// <returns>Reference to the cloned element.</returns>
        IElement DeepClone();
        /// <summary>
        /// Returns first type of parent for given Type.
        /// </summary>
        /// <param name="type">Type of parent (assignable).</param>
        IElement GetFirstParentByType(Type type);
        /// <summary>
        /// Returns first type of the parent by specific type.
        /// </summary>
        /// <typeparam name="TSearchType">Parent type.</typeparam>
        TSearchType GetFirstParentByType<TSearchType>() where TSearchType : IElement;
        /// <summary>
        /// Returns all children elements of a given type.
        /// </summary>
        /// <typeparam name="TSearchType">Type of a child element.</typeparam>
        TSearchType[] GetAllChildrenByType<TSearchType>() where TSearchType : IElement;

        /// <summary>
        /// Level of the element in tree.
        /// </summary>
        SystemStructureLevelEnum Level { get; }
        /// <summary>
        /// Defines if the element can be located on more than one place in the tree.
        /// </summary>
        bool IsUniquePerLocation { get; }
    }
}
