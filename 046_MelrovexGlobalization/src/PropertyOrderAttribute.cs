/*
 * Attribute that may be placed only on properties and carries an integer order, fixed at
 * construction and exposed read-only through Order.
 */
using System;
using System.ComponentModel;

namespace Melrovex.Globalization
{
    [AttributeUsage(AttributeTargets.Property), ReadOnly(true)]
    public sealed class PropertyOrderAttribute : Attribute
    {
        private int mOrder;

        public PropertyOrderAttribute(int order)
        {
            mOrder = order;
        }

        public int Order
        {
            get
            {
                return mOrder;
            }
        }
    }
}
