/*
 * Uses each component as its own key, so the keyed collection acts as a set with fast membership
 * checks and a throw on duplicates.
 */
using System.Collections.ObjectModel;
using System.ComponentModel;

namespace Studio.Infrastructure
{
    class CommandInvokersSet : KeyedCollection<object, Component>
    {
        protected override object GetKeyForItem(Component item)
        {
            return item;
        }
    }
}
