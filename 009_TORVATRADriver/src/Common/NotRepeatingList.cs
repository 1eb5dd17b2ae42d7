/*
 * A list that ignores an item when an equal one, found through Predicates.HasDuplicate, is already
 * present. Each add scans the whole list.
 */
using System;
using System.Collections.Generic;

namespace TORVATRA.Driver.Common
{
    [Serializable]
    public class NotRepeatingList<T> : List<T> where T : IEquatable<T>
    {
        public NotRepeatingList()
            : base()
        {

        }

        /// <summary>
        /// These methods hide the List&lt;T&gt; ones rather than override them, so calls made
        /// through a List&lt;T&gt; reference skip the duplicate check.
        /// </summary>
        public void Add(T obj)
        {
            if (!Exists(Predicates.HasDuplicate<T>(obj)))
            {
                base.Add(obj);
            }
        }

        /// <summary>
        /// Each item is checked against the items added so far, so duplicates inside the input are
        /// dropped too.
        /// </summary>
        public void AddRange(IEnumerable<T> list)
        {
            foreach (var item in list)
            {
                if (!Exists(Predicates.HasDuplicate<T>(item)))
                {
                    base.Add(item);
                }                
            }            
        }
    }
}
