/*
 * Three nested string-keyed dictionaries: a series map holds model maps, each model map holds
 * language maps, and a language map pairs strings with strings.
 */
using System.Collections.Generic;

namespace IEC103DotNetDriver.Bridge
{
    public class Iec103LanguageMap : Dictionary<string, string>
    {
        public Iec103LanguageMap () : base() { }
    }

    public class Iec103ModelMap : Dictionary<string, Iec103LanguageMap>
    {
        public Iec103ModelMap() : base() { }
    }

    public class Iec103SeriesMap : Dictionary<string, Iec103ModelMap>
    {
        public Iec103SeriesMap () : base() { }
    }
}
