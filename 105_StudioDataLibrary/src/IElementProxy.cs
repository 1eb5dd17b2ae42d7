/*
 * Declares the proxy contract for data-tree elements, the factory contract that builds such
 * proxies for an element, and the codes for file-folder operations. The proxy contract covers
 * names, description, a name length limit, the underlying IElement, and edit, copy, paste and
 * delete permissions.
 */
using Studio.Data.Model;

namespace Studio.Data.Library
{
    /// <summary>
    /// Open and extractDR are aliases with the same value as ExtractAll, so None through AddNew are
    /// 0 to 4 and both aliases equal 3.
    /// </summary>
    public enum FileFolderOperationEnum { None, Send, Extract, ExtractAll, AddNew, Open = ExtractAll, extractDR = ExtractAll };

    public interface IElementProxy
    {
        #region Properties
        string FullName { get; }

        string TypeName { get; }

        string Name { get; }

        string Description { get; }

        /// <summary>
        /// Maximum length of the element name, if there is no restrictions should return Constants.MAX_DATATREE_ITEM_NAME
        /// </summary>
        int MaxNameLength { get; }

        IElement Data { get; }

        bool CanEditName { get; }

        bool CanEditDescription { get; }

        bool CanCopy { get; }

        bool CanPaste { get; }

        bool CanDelete { get; }

        #endregion
    }

    public interface IElementProxyFactory
    {
        IElementProxy Create(IElement element);

        string SupportedType { get; }
    }
}
