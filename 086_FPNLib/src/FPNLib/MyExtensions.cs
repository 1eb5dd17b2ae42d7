/*
 * Extension methods returning a dotted name preceded by a newline and nine tabs.
 */
using System;

namespace FPNLib
{
    static class MyExtensions
    {
        public static string FullyQualifiedName(this string value, string str, string doiname, string ldName)
        {
            string[] words = value.Split('.');
            string n = Environment.NewLine+"\t\t\t\t\t\t\t\t\t";
            // Uses only the second dot-separated segment, so value needs a dot; "a.b" with an
            // empty ldName gives str.doiname.b after the leading dot is trimmed.
            string newValue = (ldName + "."+str+"."+doiname+"."+words[1]).TrimStart('.');
            value = n + newValue;
            return value;
        }

        public static string UnMapFullyQualifiedName(this string value, string doName, string doiName)
        {
            // Replacing the whole string with itself discards the input text, so only doName and
            // doiName appear.
            value = value.Replace(value, Environment.NewLine + "\t\t\t\t\t\t\t\t\t" + doName + "." + doiName);
            return value;
        }
    }
}
