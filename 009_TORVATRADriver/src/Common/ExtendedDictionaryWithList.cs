/*
 * Maps each key to a list that skips duplicate values, creating the list on the first Add for a
 * key and appending to it afterwards.
 */
using System;
using System.Collections.Generic;

namespace TORVATRA.Driver.Common
{
    public class ExtendedDictionaryWithList<TKey, TVal> : Dictionary<TKey, NotRepeatingList<TVal>>
           where TVal : IEquatable<TVal>
    {
        public void Add(TKey key, TVal val)
        {
            if (ContainsKey(key))
            {
                this[key].Add(val);
            }
            else
            {
                this.Add(key, new NotRepeatingList<TVal>() { val });
            }
        }
    }
}
