/*
 * Attribute for properties only, holding a title string set once at construction and exposed
 * read-only through Title.
 */
using System;

namespace Studio.Data.Model
{
    //used to properties to Setting Comparison table
    [AttributeUsage(AttributeTargets.Property)]
    public class ComparableAttribute : Attribute
    {
        private string title;

        public ComparableAttribute(string title)
        {
            // Stored as given; null is not rejected.
            this.title = title;
        }

        public string Title
        {
            get
            {
                return this.title;
            }
        }
    }
}
