/*
 * Subclass with no members whose exact type gives a stored element its own slot in
 * ContextElements.
 */
using Studio.Data.Library;

namespace Studio.Data.Facade.Context.CommonContexts
{
    public class ToCopyContextElementAsTemplate : ContextElement
    {
        public ToCopyContextElementAsTemplate(IElementProxy item): base(item)
        {
        }
    }
}
