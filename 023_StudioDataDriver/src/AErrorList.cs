/*
 * A plain list of error message strings, indexed by position as any List.
 */
using System.Collections.Generic;
using System.Reflection;

namespace Studio.Data.Driver;


#nullable disable
[DefaultMember("Item")]
public class AErrorList : List<string>
{
}
