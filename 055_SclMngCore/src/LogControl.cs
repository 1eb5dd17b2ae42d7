/*
 * Wraps one LogControl element of an SCL document, exposing twelve attributes as string properties
 * and keeping typed lists of its Text, Private and TrgOps children. LoadAndCreateList finds
 * LogControl children under a parent XML element and hands each to CreateAndAddToList. That method
 * registers the twelve attribute definitions, builds the instance, puts it in the caller's list
 * and then loads the three child lists from the node. The add, remove and get methods operate on
 * those lists, and Duplicate sends a deep copy of the XML through the same creation path.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Xml.Linq;

namespace SclMng.Core
{
    /// <summary>
    /// Of the three child lists, Text and TrgOps are read back as single children and Private as a
    /// collection.
    /// </summary>
    public class LogControl : SclElement
    {
        //役場:<LogControl>の下にある<Text>子要素。
        private List<SclElement> Texts;

        //役場:<LogControl>の下にある<Private>子要素。
        private List<SclElement> Privates;

        //役場:<LogControl>の下にある<TrgOps>子要素。
        private List<SclElement> TrgOpss;

        #region 第1世代:<Element>の中の値を操作する

        // 概要: ＸＭＬ要素のテキスト値を返す。

        // 戻り値:
        //     各クラスの<Element>の中のvalue値を文字列で返す。
        public string GetValue()
        {
            // XElement.Value joins the text of this element and of every descendant, so child
            // element text is included in the result.
            return GetXElement().Value;
        }

        // 概要: ＸＭＬ要素のテキスト値を置変える。

        // 引数:
        //   s:
        //     置き変えた後のテキスト下文字列を入れてください。
        public void SetValue(string s)
        {
            // The new text is handed to SclOperation.EChange with the base's change-set value and
            // number instead of being written to the XElement here.
            SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s);
        }
        #endregion

        #region SCLで拡張された属性からアクセスする

        /// <summary>
        /// Every property in this region is a thin string view of one attribute through the base
        /// GetAttribute and SetAttribute; values are not parsed or range-checked here, so bufTime
        /// and intgPd are read and written as text.
        /// </summary>
        public string SclAbufTime
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_bufTime);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_bufTime, value);
            }
        }
        /// <summary>
        /// datSet is stored as a plain string; nothing here checks it against any other element.
        /// </summary>
        public string SclAdatSet
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_datSet);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_datSet, value);
            }
        }
        public string SclAdesc
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_desc);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_desc, value);
            }
        }
        public string SclAintgPd
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_intgPd);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_intgPd, value);
            }
        }
        public string SclAldInst
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_ldInst);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_ldInst, value);
            }
        }
        public string SclAlnClass
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_lnClass);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_lnClass, value);
            }
        }
        public string SclAlnInst
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_lnInst);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_lnInst, value);
            }
        }
        /// <summary>
        /// logEna is handled as text as well; no boolean conversion happens in this class.
        /// </summary>
        public string SclAlogEna
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_logEna);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_logEna, value);
            }
        }
        public string SclAlogName
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_logName);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_logName, value);
            }
        }
        public string SclAname
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_name);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_name, value);
            }
        }
        public string SclAprefix
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_prefix);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_prefix, value);
            }
        }
        public string SclAreasonCode
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_reasonCode);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_reasonCode, value);
            }
        }
        #endregion

        #region 第成世代:子の<Text>を操作する．
        // 概要: 子の<Text>を追加する
        // 解説:子の<Text>を追加して、管理したいのリストに追加し、XML文にも追加して、指定されたの場所にデータを挿入する。
        // 引数:
        //   node:追加したい命令のElement
        //   text:目安なのcomd
        // 　positionReference:目安なのの上につけでいるか下つけるか（After：後 ， Back：前）
        // 　referenceNoTyped：<Text>の子要素自体。
        //
        // 戻り値:
        //     <Text>です。
        public Text AddText(XElement node, Text reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            // The Text gets this instance as parent and joins the Texts list; createXElement is
            // true, and the manager argument is null because the parent is supplied.
            return Text.CreateAndAddToList(this, node, Texts, true, reference, positionReference, null, referenceNoTyped);
        }
        // 概要: 子の<Text>を削除する

        // 引数:
        //   Text.text:削除したい命令のComd

        // 戻り値:
        //     削除したい命令のElementを返却する。もし、当たってない場合にはnullを返却する。
        public XElement RemoveText(Text text)
        {
            // The entry leaves Texts before the base RemoveChild runs; List.Remove does nothing
            // when the item is absent, and the result comes from RemoveChild.
            Texts.Remove(text);
            var parent = GetParent();
            return RemoveChild(text);
        }
        #endregion

        #region 第成世代:子の<Private>を操作する．
        // 概要: 子の<Private>を追加する
        // 解説:子の<Private>を追加して、管理したいのリストに追加し、XML文にも追加して、指定されたの場所にデータを挿入する。
        // 引数:
        //   node:追加したい命令のElement
        //   private:目安なのcomd
        // 　positionReference:目安なのの上につけでいるか下つけるか（After：後 ， Back：前）
        // 　referenceNoTyped：<Private>の子要素自体。
        //
        // 戻り値:
        //     <Private>です。
        public Private AddPrivate(XElement node, Private reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            // Same path as AddText, aimed at the Privates list.
            return Private.CreateAndAddToList(this, node, Privates, true, reference, positionReference, null, referenceNoTyped);
        }
        // 概要: 子の<Private>を削除する

        // 引数:
        //   Private.private:削除したい命令のComd

        // 戻り値:
        //     削除したい命令のElementを返却する。もし、当たってない場合にはnullを返却する。
        public XElement RemovePrivate(Private private_)
        {
            // Same order as RemoveText: the list entry goes first, then the base RemoveChild.
            Privates.Remove(private_);
            var parent = GetParent();
            return RemoveChild(private_);
        }
        #endregion

        #region 第成世代:子の<TrgOps>を操作する．
        // 概要: 子の<TrgOps>を追加する
        // 解説:子の<TrgOps>を追加して、管理したいのリストに追加し、XML文にも追加して、指定されたの場所にデータを挿入する。
        // 引数:
        //   node:追加したい命令のElement
        //   trgOps:目安なのcomd
        // 　positionReference:目安なのの上につけでいるか下つけるか（After：後 ， Back：前）
        // 　referenceNoTyped：<TrgOps>の子要素自体。
        //
        // 戻り値:
        //     <TrgOps>です。
        public TrgOps AddTrgOps(XElement node, TrgOps reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            // Adds to TrgOpss; because GetTrgOps returns a value only while this list holds
            // exactly one entry, adding a second TrgOps makes GetTrgOps return null.
            return TrgOps.CreateAndAddToList(this, node, TrgOpss, true, reference, positionReference, null, referenceNoTyped);
        }
        // 概要: 子の<TrgOps>を削除する

        // 引数:
        //   TrgOps.trgOps:削除したい命令のComd

        // 戻り値:
        //     削除したい命令のElementを返却する。もし、当たってない場合にはnullを返却する。
        public XElement RemoveTrgOps(TrgOps trgOps)
        {
            // Removing one of two TrgOps entries leaves a single entry, so GetTrgOps returns the
            // remaining one again.
            TrgOpss.Remove(trgOps);
            var parent = GetParent();
            return RemoveChild(trgOps);
        }
        #endregion

        #region 第成世代:子の<Text>を取得する．

        // 概要: 子の<Text>を取得する
        // 作成日::2018/09/04
        // 引数:
        //   なし

        // 戻り値:
        //   子の<Text>を取ります。もし操作ミスっで複数の<Text>を取得できれば、nullを返す。
        public Text GetText()
        {
            Text text = null;
            // Exactly one entry is required: zero or two or more give null, and a non-Text entry
            // also gives null through the as cast.
            if (Texts.Count == 1)
            {
                text = Texts.First() as Text;
            }
            return text;
        }
        #endregion

        #region 第成世代:子の<Private>を取得する．

        // 概要: 子の<Private>を取得する
        // 作成日::2018/09/04
        // 引数:
        //   なし

        // 戻り値:
        //   子の<Private>を取ります。複数の<Private>を取得できれば、全部取得できる。
        public ReadOnlyCollection<Private> GetPrivates()
        {
            // A new list on each call gives callers a read-only snapshot; its count matches
            // Privates, and any non-Private entry appears as null.
            var privates = new List<Private>();
            foreach (SclElement sclElement in Privates)
            {
                privates.Add(sclElement as Private);
            }
            return privates.AsReadOnly();
        }
        #endregion

        #region 第成世代:子の<TrgOps>を取得する．

        // 概要: 子の<TrgOps>を取得する
        // 作成日::2018/09/04
        // 引数:
        //   なし

        // 戻り値:
        //   子の<TrgOps>を取ります。もし操作ミスっで複数の<TrgOps>を取得できれば、nullを返す。
        public TrgOps GetTrgOps()
        {
            TrgOps trgOps = null;
            // Same single-child rule as GetText: with 0 entries or with 2 or more, the result is
            // null.
            if (TrgOpss.Count == 1)
            {
                trgOps = TrgOpss.First() as TrgOps;
            }
            return trgOps;
        }
        #endregion

        #region 複製
        //解説: 過去のSCL雛形を検索して、そのLogControlを見つけたから、使われたい場合
        //引数:
        //      reference:指定したい<LogControl>です。
        //      positionReference: 上或いは下も指定できる。
        public LogControl Duplicate(SclElement sclElement = null, LogControl reference = null, SclPosition positionReference = SclPosition.After)
        {
            // Returns null when there is no parent or no list under the LogControl key; otherwise
            // a new LogControl built from a copy of this element's XML.
            LogControl logControl = null;
            // sclElement picks the destination list, and the duplicate is created under it.
            var parent = sclElement == null ? GetParent() : sclElement;
            if (parent != null)
            {
                // Uses the same element-name key that LoadAndCreateList declares under, so the
                // copy joins the siblings loaded from XML.
                var logControls = parent.GetList(SclDef.SCL_E_LogControl);
                if (logControls != null)
                {
                    // The XElement copy constructor deep-copies attributes and children, so the
                    // duplicate's Text, Private and TrgOps nodes are new nodes too.
                    XElement xElement = new XElement(GetXElement());
                    if (xElement != null)
                    {
                        // Example with [A, B, C] and reference C: After gives [A, B, C, copy] and
                        // Before gives [A, B, copy, C]; without a reference, After appends and
                        // Before inserts first.
                        logControl = CreateAndAddToList(parent, xElement, logControls, true, reference, positionReference, null, null);
                    }
                }
            }
            return logControl;
        }
        #endregion

        #region コンスタラクタ
        /// <summary>
        /// The typed reference wins over referenceNoTyped when both are given; the three child
        /// lists are still null while this constructor runs, since they are assigned only after it
        /// returns.
        /// </summary>
        public LogControl(SclElementMng sclMng, SclElement parent, XElement xelement,
            List<SclAttributeDefinition> sclAttributeDefinition = null, bool createXElement = false,
            LogControl reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null) :
            base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, reference != null ? reference : referenceNoTyped, positionReference)
        {
            //午後2017/05/23：追加する新規登録メンバーはデボルトの場合に、ADDするので、一番先に登録する。
            if (parent != null)
            {
                //親のclassに<LogControl>のclassとして登録する。
                GetParent().AddChild(this, 0);
            }
            // OnCreated comes after the base constructor and the registration with the parent.
            OnCreated(sclMng, parent, xelement);
        }
        #endregion

        #region リスト化
        // 概要: 生成して、管理したいのリストに追加する

        // 引数:
        //   parent::親の<element>を指定する
        //   mng::sclの管理を指定する「parentが未定義の時に、必ず指定してください。」
        //   node:生成したいのものの<elementElement>
        //   logControls:管理したいのリスト
        //   createXElement:<element>をつくるかどうか
        //   reference:参考としての<LogControl>
        //   positionReference:参考の上か下か
        //   referenceNoTyped：同じクラスにリファレンスするのインスタンスが自身の型宣言されてない場合、自身バージョンへのcast。
        // 戻り値:
        //   生成したののクラスの参考

        public static LogControl CreateAndAddToList(SclElement parent, XElement node, List<SclElement> logControls = null, bool createXElement = false, LogControl reference = null, SclPosition positionReference = SclPosition.After, SclElementMng elementMng = null, SclElement referenceNoTyped = null)
        {
            LogControl logControl_ = null;
            // The parent's manager is used whenever parent is set; elementMng is consulted only
            // without a parent, and with neither nothing is built and null is returned.
            var mng = parent != null ? parent.GetMng() : elementMng;
            if (mng != null)
            {
                SclAttributeDefinition sclAttributeDefinition = null;
                List<SclAttributeDefinition> sclAttributeDefinitions = new List<SclAttributeDefinition>();
                if (sclAttributeDefinitions != null)
                {
                    // Twelve definitions are created in a fixed order matching the properties
                    // above, each with the same flag and a null third argument; the first Create
                    // that returns null ends the method with null.
                    sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_bufTime, true, null);
                    if (sclAttributeDefinition != null)
                    {
                        sclAttributeDefinitions.Add(sclAttributeDefinition);
                        sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_datSet, true, null);
                        if (sclAttributeDefinition != null)
                        {
                            sclAttributeDefinitions.Add(sclAttributeDefinition);
                            sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_desc, true, null);
                            if (sclAttributeDefinition != null)
                            {
                                sclAttributeDefinitions.Add(sclAttributeDefinition);
                                sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_intgPd, true, null);
                                if (sclAttributeDefinition != null)
                                {
                                    sclAttributeDefinitions.Add(sclAttributeDefinition);
                                    sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_ldInst, true, null);
                                    if (sclAttributeDefinition != null)
                                    {
                                        sclAttributeDefinitions.Add(sclAttributeDefinition);
                                        sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_lnClass, true, null);
                                        if (sclAttributeDefinition != null)
                                        {
                                            sclAttributeDefinitions.Add(sclAttributeDefinition);
                                            sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_lnInst, true, null);
                                            if (sclAttributeDefinition != null)
                                            {
                                                sclAttributeDefinitions.Add(sclAttributeDefinition);
                                                sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_logEna, true, null);
                                                if (sclAttributeDefinition != null)
                                                {
                                                    sclAttributeDefinitions.Add(sclAttributeDefinition);
                                                    sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_logName, true, null);
                                                    if (sclAttributeDefinition != null)
                                                    {
                                                        sclAttributeDefinitions.Add(sclAttributeDefinition);
                                                        sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_name, true, null);
                                                        if (sclAttributeDefinition != null)
                                                        {
                                                            sclAttributeDefinitions.Add(sclAttributeDefinition);
                                                            sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_prefix, true, null);
                                                            if (sclAttributeDefinition != null)
                                                            {
                                                                sclAttributeDefinitions.Add(sclAttributeDefinition);
                                                                sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_reasonCode, true, null);
                                                                if (sclAttributeDefinition != null)
                                                                {
                                                                    sclAttributeDefinitions.Add(sclAttributeDefinition);

                                                                    // Reached only after all twelve definitions were
                                                                    // created; the constructor receives both reference
                                                                    // and referenceNoTyped and chooses between them.
                                                                    logControl_ = new LogControl(mng, parent, node, sclAttributeDefinitions, createXElement, reference, positionReference, referenceNoTyped);
                                                                    if (logControl_ != null)
                                                                    {
                                                                        //---------参考になるclassがあれば、それによって追加する。ないの場合に、上も下も影響なしで、Addする。

                                                                        if (logControls != null)
                                                                        {
                                                                            if (reference != null)
                                                                            {
                                                                                //必ず、リストを管理してください。
                                                                                var index = logControls.IndexOf(reference);
                                                                                // A reference missing from logControls gives -1, and
                                                                                // the new instance is then returned without being
                                                                                // put in the list.
                                                                                if (index != -1)
                                                                                {
                                                                                    if (positionReference == SclPosition.After)
                                                                                    {
                                                                                        // After moves the insert point one past the
                                                                                        // reference; Before inserts at the reference's index
                                                                                        // and pushes the reference down by one.
                                                                                        index++;
                                                                                    }
                                                                                    logControls.Insert(index, logControl_);
                                                                                }
                                                                            }
                                                                            else
                                                                            {
                                                                                // With no reference, After appends, Before inserts
                                                                                // at index 0, and any other value leaves the list
                                                                                // untouched.
                                                                                if (positionReference == SclPosition.After)
                                                                                {
                                                                                    logControls.Add(logControl_);
                                                                                }
                                                                                else if (positionReference == SclPosition.Before)
                                                                                {
                                                                                    logControls.Insert(0, logControl_);
                                                                                }
                                                                            }
                                                                        }

                                                                        //---------子の<Text>を持ったの場合に、親の下つけて、作成する。

                                                                        logControl_.Texts = Text.LoadAndCreateList(node, logControl_);
                                                                        // Child lists are loaded from node in the order
                                                                        // Text, Private, TrgOps, after the instance has been
                                                                        // placed in the list, each with the new LogControl
                                                                        // as parent.
                                                                        logControl_.Privates = Private.LoadAndCreateList(node, logControl_);
                                                                        logControl_.TrgOpss = TrgOps.LoadAndCreateList(node, logControl_);
                                                                    }
                                                                }
                                                            }
                                                        }
                                                    }
                                                }
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }
            return logControl_;
        }
        #endregion
        //解説:Xmlからインスタンスを作成して、リスト化して、親の<Text>を判断しながら、Addしてください。
        //・引数parentElement=xmlのデータ
        //・引数parentItem=parentItem
        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
        {
            List<SclElement> logControls = null;
            // A null parentElement returns null without declaring anything; otherwise parentItem
            // must be non-null, as DeclareElement is called on it.
            if (parentElement != null)
            {
                //作ったXelementをリストに追加する

                var xElements = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_LogControl);
                // The empty list is declared before the loop, so parentItem holds the very list
                // that is then filled.
                logControls = new List<SclElement>();
                //このパースになった事を知らせる

                parentItem.DeclareElement(SclDef.SCL_E_LogControl, logControls, false, false);

                // Only direct children with the SCL-namespace LogControl name are visited, in
                // document order.
                foreach (XElement xElement in xElements)
                {
                    // Default arguments are used: no new XML element, no reference and After, so
                    // each item is appended and the manager comes from parentItem.
                    CreateAndAddToList(parentItem, xElement, logControls);
                }
            }

            // A parent with no LogControl children yields an empty, declared list rather than
            // null.
            return logControls;
        }

    }
}
