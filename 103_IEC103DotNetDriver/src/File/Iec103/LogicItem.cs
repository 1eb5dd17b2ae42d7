/*
 * Defines LogicItem, an entry of a logic list, and LogicOperatorsStrings, the words used to print
 * its operators. A LogicItem holds an index, raw text, visibility, group and description, plus an
 * operator and class set by the caller. Its string members build tab-separated lines: an operator
 * word and/or a class prefix taken from IndexStrings, followed by the item text converted to
 * Unicode and trimmed.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using Melrovex.Common;

namespace IEC103DotNetDriver.File.Iec103
{

    /// <summary>
    /// Operator words; AND_NOT and OR_NOT are printed by joining two of them with a space, e.g.
    /// "and not".
    /// </summary>
    internal class LogicOperatorsStrings
    {
        internal const string OperatorOR = "or";
        internal const string OperatorAND = "and";
        internal const string OperatorNOT = "not";
    }


    public class LogicItem
    {
        private int mIdx;
        private LogicOperators mOperator;
        private LogicClass mClass;
        private string mText;
        private bool mVisible;
        private string mGroup;

        private string mDesc;
        private IList<string> mIndexStrings;

        #region "Interface"
        #region "Constructor"

        /// <summary>
        /// Null or empty group, description and text become string.Empty, and a negative index is
        /// clamped to 0. Operator and class start as None, and IndexStrings stays null until set.
        /// </summary>
        public LogicItem(int idx, string text, bool visible, string group, string desc)
        {
            mGroup = group;
            if (string.IsNullOrEmpty(mGroup))
            {
                mGroup = string.Empty;
            }

            mDesc = desc;
            if (string.IsNullOrEmpty(mDesc))
            {
                mDesc = string.Empty;
            }

            mIdx = idx;
            if (mIdx < 0)
            {
                mIdx = 0;
            }

            mOperator = LogicOperators.None;
            mClass = LogicClass.None;
            mText = text;
            if (string.IsNullOrEmpty(mText))
            {
                mText = string.Empty;
            }
            mVisible = visible;
        }
        #endregion

        #region "Properties"

        public int Idx
        {
            get { return mIdx; }
        }

        public string Group
        {
            get { return mGroup; }
        }

        /// <summary>
        /// Returns the description passed to the constructor, not the text.
        /// </summary>
        public string Name
        {
            get { return mDesc; }
        }

        /// <summary>
        /// Takes the first seven characters of the raw, unconverted text; e.g. "0101234 Trip" gives
        /// "0101234". Texts shorter than seven give empty.
        /// </summary>
        public string CellAddress
        {
            get
            {
                if (string.IsNullOrEmpty(mText) || mText.Length < 7)
                {
                    return string.Empty;
                }

                return mText.Substring(0, 7);
            }
        }

        public LogicOperators Operator
        {
            get { return mOperator; }
            set { mOperator = value; }
        }

        public LogicClass LClass
        {
            get { return mClass; }
            set { mClass = value; }
        }

        public IList<string> IndexStrings
        {
            get { return mIndexStrings; }
            set { mIndexStrings = value; }
        }

        public bool Visible
        {
            get { return mVisible; }
            set { mVisible = value; }
        }
        #endregion

        #region "Public methods"

        /// <summary>
        /// Converts the stored symbols to Unicode via Conversion before trimming, so the result can
        /// differ from the raw text that CellAddress uses.
        /// </summary>
        public override string ToString()
        {
            return Conversion.MapProturaSymbolsToUnicode(mText).Trim();
        }

        public string ToStringWithOperator
        {
            get
            {
                return ToStringWithGivenOperator(mOperator);
            }
        }

        /// <summary>
        /// Produces the same string as ToStringWithOperator.
        /// </summary>
        public string ToStringWithOperatorTekst
        {
            get
            {
                return ToStringWithGivenOperator(mOperator);
            }
        }

        public string ToStringOperator
        {
            get
            {
                return ToStringGivenOperator(mOperator);
            }
        }

        public string ToStringWithClass
        {
            get
            {
                return ToStringWithGivenClass(mClass);
            }
        }

        /// <summary>
        /// Combines the operator word, the class prefix and the text, giving three tab-separated
        /// fields such as "and\t&lt;prefix&gt;\t&lt;text&gt;".
        /// </summary>
        public string ToStringWithOperatorAndClass
        {
            get
            {
                return string.Format("{0}\t{1}", ToStringOperator, ToStringWithClass);
            }
        }

        private string ToStringWithGivenClass(LogicClass lclass)
        {
            string valStr = GetStringBasedOnGivenClass(lclass);

            return string.Format("{0}\t{1}", valStr, ToString());
        }

        /// <summary>
        /// Uses the class's enum value as a position in IndexStrings; e.g. value 2 with three
        /// strings returns the third. A missing list, an empty list or a position past the end
        /// gives empty.
        /// </summary>
        private string GetStringBasedOnGivenClass(LogicClass lclass)
        {
            if (mIndexStrings == null || mIndexStrings.Count == 0)
            {
                return string.Empty;
            }

            int index = (int)lclass;
            if (index < mIndexStrings.Count)
            {
                return mIndexStrings[index];
            }

            return string.Empty;
        }

        /// <summary>
        /// None, or any value not in the switch, gives an empty operator word, so the line starts
        /// with a tab.
        /// </summary>
        public string ToStringWithGivenOperator(LogicOperators eOperator)
        {
            string operatorStr = string.Empty;

            switch (eOperator)
            {
                case LogicOperators.OR:
                    operatorStr = LogicOperatorsStrings.OperatorOR;
                    break;
                case LogicOperators.AND:
                    operatorStr = LogicOperatorsStrings.OperatorAND;
                    break;
                case LogicOperators.NOT:
                    operatorStr = LogicOperatorsStrings.OperatorNOT;
                    break;
                case LogicOperators.AND_NOT:
                    operatorStr = LogicOperatorsStrings.OperatorAND + " " + LogicOperatorsStrings.OperatorNOT;
                    break;
                case LogicOperators.OR_NOT:
                    operatorStr = LogicOperatorsStrings.OperatorOR + " " + LogicOperatorsStrings.OperatorNOT;
                    break;

            }

            return string.Format("{0}\t{1}", operatorStr, ToString());
        }

        public string ToStringGivenOperator(LogicOperators eOperator)
        {
            string operatorStr = string.Empty;

            switch (eOperator)
            {
                case LogicOperators.OR:
                    operatorStr = LogicOperatorsStrings.OperatorOR;
                    break;
                case LogicOperators.AND:
                    operatorStr = LogicOperatorsStrings.OperatorAND;
                    break;
                case LogicOperators.NOT:
                    operatorStr = LogicOperatorsStrings.OperatorNOT;
                    break;
                case LogicOperators.AND_NOT:
                    operatorStr = LogicOperatorsStrings.OperatorAND + " " + LogicOperatorsStrings.OperatorNOT;
                    break;
                case LogicOperators.OR_NOT:
                    operatorStr = LogicOperatorsStrings.OperatorOR + " " + LogicOperatorsStrings.OperatorNOT;
                    break;
            }

            return operatorStr;
        }

        /// <summary>
        /// All fields are copied, but IndexStrings is the same list reference, so changes to that
        /// list's contents show in both items.
        /// </summary>
        public LogicItem Clone()
        {
            LogicItem newItem = new LogicItem(mIdx, mText, mVisible, mGroup, mDesc);
            newItem.mIndexStrings = mIndexStrings;
            newItem.mOperator = mOperator;
            newItem.mClass = mClass;

            return newItem;
        }
        #endregion
        #endregion
    }
}
