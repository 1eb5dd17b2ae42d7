/*
 * One branch of an if / else-if / else chain in a template. Its condition is a list of key=value
 * tests, where '_' means AND and a space means OR. For example, "A=1_B=2 C=3" holds when A is 1
 * and B is 2, or when C is 3. The section keeps state across the chain: after one condition has
 * matched, later Matches calls return false, and Close turns it into the else branch, which
 * returns true only if nothing matched before.
 */
using System;
using System.Collections.Generic;

namespace VelraBex.Common.VF2File
{
    public class TemplateConditionSection
    {
        protected const char orOperator = ' ';
        protected const char andOperator = '_';
        protected const char equalOperator = '=';
        public bool ErrorInCondition { get; protected set; }
        public bool Closed { get; private set; }
        private bool _matched = false;
        protected string _conditionString;

        public TemplateConditionSection(string conditionString)
        {
            SetCondition(conditionString);
        }
        public void SetCondition(string conditionString)
        {
            // After a match or Close, the stored condition is frozen, so later else-if texts
            // passed here are ignored.
            if (!_matched && !Closed)
            {
                _conditionString = conditionString.Trim();
            }
        }
        public void Close()
        {
            Closed = true;
        }

        public bool Matches(IReadOnlyDictionary<string, string> templateParams)
        {
            if (_matched)
            {
                return false; // Only one selection in an if block
            }

            if (Closed)
            {
                return true; // Default selection in else block
            }

            _matched = MatchesCondition(templateParams);
            return _matched;
        }

        private bool MatchesCondition(IReadOnlyDictionary<string, string> templateParams)
        {
            // Adjacent spaces produce empty parts, which then fail the key=value test and set
            // ErrorInCondition.
            var orCondition = _conditionString.Split(orOperator);
            for (int i = 0; i < orCondition.Length; i++)
            {
                if (SubConditionMatches(orCondition[i], templateParams))
                {
                    return true;
                }
            }
            return false;
        }

        protected bool SubConditionMatches(string condition, IReadOnlyDictionary<string, string> templateParams)
        {
            var andCondition = condition.Split(andOperator);
            for (int i = 0; i < andCondition.Length; i++)
            {
                if (!SimpleConditionMatches(andCondition[i], templateParams))
                {
                    return false;
                }
            }
            return true;
        }

        protected bool SimpleConditionMatches(string simpleCondition, IReadOnlyDictionary<string, string> templateParams)
        {
            var sides = simpleCondition.Split(equalOperator);
            if (sides.Length == 2)
            {
                // An unknown key just fails this test without flagging an error; values are
                // compared by exact string equality.
                if (templateParams.TryGetValue(sides[0], out var parameterValue))
                {
                    return parameterValue == sides[1];
                }
                else
                {
                    return false;
                }
            }
            else
            {
                // Set for any part without exactly one '=' and never cleared afterwards; parts
                // skipped by short-circuit evaluation are never checked.
                ErrorInCondition = true;
                return false;
            }
        }
    }
}
