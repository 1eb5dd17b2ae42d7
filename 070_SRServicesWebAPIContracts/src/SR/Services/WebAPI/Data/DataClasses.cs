/*
 * Shared data shapes for product hierarchies, swaps, preferences, bookmarks and paged product
 * search. BookMark gives value equality over its name, reference and serial number.
 * ProductListResult carries one page of search hits together with the page number, the page size
 * and the total count.
 */
using System;
using System.Collections.Generic;

namespace SR.Services.WebAPI.Data
{
    public class ProductHierarchy
    {
        /// <summary>
        /// The parent and its direct children are reference and serial number pairs; AddChildren
        /// and RemoveChildren take the same node type.
        /// </summary>
        public IEnumerable<ProductHierarchyNode> Children { get; set; }

        public ProductHierarchyNode Parent { get; set; }
    }

    public class ProductHierarchyNode
    {
        public string Reference { get; set; }

        public string SerialNumber { get; set; }
    }

    public class ProductSwapInfo
    {
        public string NewAssetReference { get; set; }

        public string NewAssetSerialNumber { get; set; }

        public string OldAssetReference { get; set; }

        public string OldAssetSerialNumber { get; set; }

        /// <summary>
        /// A plain DateTime, unlike the optional swap date that the product Swap call accepts.
        /// </summary>
        public DateTime SwapDate { get; set; }
    }

    public class UserPreferenceResult
    {
        public string CountryCode { get; set; }

        public string LanguageCode { get; set; }

        public int RegionId { get; set; }

        public bool EmailNotification { get; set; }
    }

    public class BookMarkListResult
    {
        public IEnumerable<BookMark> History { get; set; }

        public IEnumerable<BookMark> Items { get; set; }
    }

    public class BookMark : IEquatable<BookMark>
    {
        public string Name { get; set; }

        public string Reference { get; set; }

        public string SerialNumber { get; set; }

        /// <summary>
        /// Two bookmarks are equal only when all three strings match ordinally, with null matching
        /// null; a null argument gives false. Only this typed overload is defined here, so
        /// Equals(object) and GetHashCode keep their reference-based defaults, which hash sets and
        /// dictionaries use.
        /// </summary>
        public bool Equals(BookMark other)
        {
            return other != null && string.Equals(other.Name, Name) && string.Equals(other.Reference, Reference) && string.Equals(other.SerialNumber, SerialNumber);
        }
    }

    public class ProductListResult
    {
        public int PageNo { get; set; }

        public int PageSize { get; set; }

        public IEnumerable<ProductSearchInfo> Results { get; set; }

        public int TotalCount { get; set; }
    }

    public class ProductSearchInfo
    {
        public string Description { get; set; }

        public IEnumerable<string> RangeNames { get; set; }

        public string Reference { get; set; }
    }
}
