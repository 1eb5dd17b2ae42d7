/*
 * Two subclasses with no members, for cut and for copy; their different runtime types let
 * ContextElements hold one element of each.
 */
using Studio.Data.Library;

namespace Studio.Data.Facade.Context.CommonContexts
{
    public class ToCutContextElement : ContextElement
    {
        public ToCutContextElement(IElementProxy item) : base(item)
        {
        }
    }

    public class ToCopyContextElement : ContextElement
    {
        public ToCopyContextElement(IElementProxy item) : base(item)
        {
        }
    }
}
