/*
 * Stores values under increasing integer keys it hands out, and looks them up or removes them by
 * key.
 */
using System;
using System.Collections.Generic;

namespace IEC103DotNetDriver.Bridge
{
    public class ValueMapper<ValueType>
    {
        internal int addValue(ValueType value)
        {
            int key = getNextKey();
            mMap.Add(key, value);
            return key;
        }

        Dictionary<int, ValueType> mMap = new Dictionary<int, ValueType>();

        private int mLastKey = 0;

        /// <summary>
        /// Pre-increment makes the first key 1, and keys are never reused after removal.
        /// </summary>
        private int getNextKey()
        {
            return ++mLastKey;
        }

        /// <summary>
        /// Returns the stored value, or the type's default for a key that is unknown or already
        /// removed.
        /// </summary>
        internal ValueType getValue(int key)
        {
            ValueType value = default(ValueType);
            try
            {
                if (mMap.ContainsKey(key))
                {
                    return mMap[key];
                }
            }
            catch (Exception ex)
            {
                // value was not found!
            }
            return value;
        }

        internal void RemoveValue(int key)
        {
            if (mMap.ContainsKey(key))
            {
                mMap.Remove(key);
            }
        }
    }
}
