/*
 * List of group nodes, used for both the flat group list and the child lists.
 */
using System.Collections.Generic;

namespace IEC103DotNetDriver.Bridge
{
    public class Iec103GroupDescListByDotNet : List<Iec103GroupDescByDotNet>
    {
    }
}
