using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using Studio.Data.Driver.File.Iec103;

namespace Studio.Data.Driver.Iec103
{
    /// <remarks>
    /// Retezec a logicky operator tvori jednu polozku logickeho pole
    /// </remarks>
    public class LogicItem
    {
        #region Promenne

        private int mIdx;
        private LogicOperators mOperator;
        private string mText;
        private bool mVisible;
        private string mGroup;
        private string mDesc;

        #endregion

        #region Konstruktor
        /// <summary>
        /// Null or empty text, group and description become empty strings, and a negative index
        /// becomes 0. The operator always starts as None.
        /// </summary>
        public LogicItem(int idx, string text, [MarshalAs(UnmanagedType.U1)] bool visible, string group, string desc)
        {

            mGroup = group;
            if (string.IsNullOrEmpty(group))
            {
                mGroup = string.Empty;
            }

            mDesc = desc;
            if (string.IsNullOrEmpty(desc))
            {
                mDesc = string.Empty;
            }

            mIdx = idx;
            if (idx < 0)
            {
                mIdx = 0;
            }
            mOperator = LogicOperators.None;
            mText = text;
            if (string.IsNullOrEmpty(text))
            {
                mText = string.Empty;
            }
            mVisible = visible;
        }
        #endregion

        #region Vlastnosti

        #region Index
        /// <summary>
        /// Pozice znacky v logickem poli
        /// </summary>
        public int Idx
        {
            get
            {
                return mIdx;
            }
        }
        #endregion

        #region Group
        /// <summary>
        /// Text skupiny: (Settings, Events, ...)
        /// </summary>
        public string Group
        {
            get { return mGroup; }
        }
        #endregion

        #region Name
        /// <summary>
        /// Jmeno znacky
        /// </summary>
        public string Name
        {
            get { return mDesc; }
        }
        #endregion

        /// <summary>
        /// Zjisti adresu bunky z matice rozvadece
        /// </summary>
        public string CellAddress
        {
            get
            {
                // The cell address is the first 7 characters of the text, for example "A01B02C
                // extra" gives "A01B02C". Text shorter than 7 characters gives an empty string.
                if (!string.IsNullOrEmpty(mText) && (mText.Length >= 7))
                {
                    return mText.Substring(0, 7);
                }
                return string.Empty;
            }
        }

        #region Operator
        /// <summary>
        /// Logicky operator: Or, And
        /// </summary>
        public LogicOperators Operator
        {
            get
            {
                return mOperator;
            }
            set
            {
                mOperator = value;
            }
        }
        #endregion

        #region Visible
        /// <summary>
        /// Vrati/nastavi zda se ma zobrazit polozka
        /// 1) Musi byt znacka tak/tak v nastaveni a nesmi byt skryta
        /// v matici rozvadece.
        /// 2) Nebo musi existovat tato znacka v matici rozvadece jinak false.
        /// </summary>
        public bool Visible
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return mVisible;
            }
            [param: MarshalAs(UnmanagedType.U1)]
            set
            {
                mVisible = value;
            }
        }
        #endregion

        #endregion

        #region Metody

        /// <summary>
        /// Prevede objek do stringu pro zobrazovani napr. v tutti parpamatrizace
        /// prvku logiky.
        /// </summary>
        /// <returns>Zobrazovatelny text</returns>
        public override string ToString()
        {
            // Returns the text without its operator. This is never null because the constructor
            // normalizes it.
            return mText;
        }

        /// <summary>
        /// Vraci text poloz
        /// </summary>
        public string ToStringWithOperator
        {
            get
            {
                return ToStringWithGivenOperator(mOperator);
            }
        }

        public string ToStringWithOperatorTekst
        {
            get
            {
                // Gives the same result as ToStringWithOperator.
                return ToStringWithGivenOperator(mOperator);
            }
        }

        /// <summary>
        /// Composite operators join their words with a space. For example, AND_NOT with text "X"
        /// gives "and not\tX".
        /// </summary>
        public string ToStringWithGivenOperator(LogicOperators eOperator)
        {
            string tmpy = string.Empty;
            switch (eOperator)
            {
                case LogicOperators.NOT:
                    tmpy = LogicOperatorsStrings.OperatorNOT;
                    break;

                case LogicOperators.OR:
                    tmpy = LogicOperatorsStrings.OperatorOR;
                    break;

                case LogicOperators.AND:
                    tmpy = LogicOperatorsStrings.OperatorAND;
                    break;

                case LogicOperators.OR_NOT:
                    tmpy = string.Format("{0} {1}", LogicOperatorsStrings.OperatorOR, LogicOperatorsStrings.OperatorNOT);
                    break;

                case LogicOperators.AND_NOT:
                    tmpy = string.Format("{0} {1}", LogicOperatorsStrings.OperatorAND, LogicOperatorsStrings.OperatorNOT);
                    break;
            }

            return string.Format("{0}\t{1}", tmpy, mText);
        }

        /// <summary>
        /// Vytvoreni kopie
        /// </summary>
        public LogicItem Clone()
        {
            // The copy always gets the None operator, because the constructor resets it and the
            // current operator is not carried over.
            return new LogicItem(mIdx, mText, mVisible, mGroup, mDesc);
        }

        #endregion
    }

    /// <remarks>Kolekce logickych prvku</remarks>
    public class LogicItemList : List<LogicItem>
    {

    }
}
