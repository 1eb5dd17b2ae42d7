/*
 * Wraps one Log element of an SCL document and keeps two typed child lists, for its Text and
 * Private children, next to the XML. LoadAndCreateList scans a parent XML element for Log children
 * and passes each to CreateAndAddToList, which registers the desc and name attribute definitions,
 * constructs the instance, places it in the caller's list and then loads both child lists from the
 * node. The Add, Remove and Get methods depend on those lists being filled that way, and Duplicate
 * reuses CreateAndAddToList on a deep copy of the XML.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Xml.Linq;

namespace SclMng.Core
{
    /// <summary>
    /// Parent link, attribute storage and child removal come from the SclElement base; this class
    /// adds the typed Text and Private lists and defines no typed accessor for its parent.
    /// </summary>
    public class Log : SclElement
    {
        //役場:<Log>の下にある<Text>子要素。
        private List<SclElement> Texts;

        //役場:<Log>の下にある<Private>子要素。
        private List<SclElement> Privates;

        #region 第1世代:<Element>の中の値を操作する

        // 概要: ＸＭＬ要素のテキスト値を返す。

        // 戻り値:
        //     各クラスの<Element>の中のvalue値を文字列で返す。
        public string GetValue()
        {
            // XElement.Value concatenates the text of this element and every descendant, so the
            // result is not only the element's own text.
            return GetXElement().Value;
        }

        // 概要: ＸＭＬ要素のテキスト値を置変える。

        // 引数:
        //   s:
        //     置き変えた後のテキスト下文字列を入れてください。
        public void SetValue(string s)
        {
            // Passes the new text with the base's change-set value and number to
            // SclOperation.EChange instead of writing to the XElement here.
            SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s);
        }
        #endregion

        #region SCLで拡張された属性からアクセスする

        /// <summary>
        /// Both properties map to the attribute names that CreateAndAddToList registers, desc and
        /// name, through the base GetAttribute and SetAttribute.
        /// </summary>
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
            // The Text gets this instance as parent, goes into its Texts list and receives a new
            // XML element because createXElement is true; the manager argument stays null since a
            // parent is supplied.
            return Text.CreateAndAddToList(this, node, Texts, true, reference, positionReference, null, referenceNoTyped);
        }
        // 概要: 子の<Text>を削除する

        // 引数:
        //   Text.text:削除したい命令のComd

        // 戻り値:
        //     削除したい命令のElementを返却する。もし、当たってない場合にはnullを返却する。
        public XElement RemoveText(Text text)
        {
            // The list entry is dropped before the base RemoveChild runs, and List.Remove leaves
            // the list as it is when the item is absent; the return value is the result of
            // RemoveChild.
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
            // Same path as AddText, targeting the Privates list.
            return Private.CreateAndAddToList(this, node, Privates, true, reference, positionReference, null, referenceNoTyped);
        }
        // 概要: 子の<Private>を削除する

        // 引数:
        //   Private.private:削除したい命令のComd

        // 戻り値:
        //     削除したい命令のElementを返却する。もし、当たってない場合にはnullを返却する。
        public XElement RemovePrivate(Private private_)
        {
            Privates.Remove(private_);
            var parent = GetParent();
            return RemoveChild(private_);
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
            // Null unless there is exactly one entry: zero or two Text children both give null,
            // and a non-Text entry also gives null through the as cast.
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
            // A fresh list on each call, so callers get a read-only snapshot, and later changes to
            // Privates do not show in it.
            var privates = new List<Private>();
            foreach (SclElement sclElement in Privates)
            {
                privates.Add(sclElement as Private);
            }
            return privates.AsReadOnly();
        }
        #endregion

        #region 複製
        //解説: 過去のSCL雛形を検索して、そのLogを見つけたから、使われたい場合
        //引数:
        //      reference:指定したい<Log>です。
        //      positionReference: 上或いは下も指定できる。
        public Log Duplicate(SclElement sclElement = null, Log reference = null, SclPosition positionReference = SclPosition.After)
        {
            // Null comes back when there is no parent or no Log list under the parent; otherwise
            // the result is a copy built from this element's XML.
            Log log = null;
            // sclElement chooses the target list, and the copy is created under it.
            var parent = sclElement == null ? GetParent() : sclElement;
            if (parent != null)
            {
                var logs = parent.GetList(SclDef.SCL_E_Log);
                if (logs != null)
                {
                    // new XElement(XElement) deep-copies attributes and descendants, so the copy
                    // shares no XML nodes with the original.
                    XElement xElement = new XElement(GetXElement());
                    if (xElement != null)
                    {
                        // Placement follows reference: with [A, B] and reference A, After gives
                        // [A, copy, B] and Before gives [copy, A, B].
                        log = CreateAndAddToList(parent, xElement, logs, true, reference, positionReference, null, null);
                    }
                }
            }
            return log;
        }
        #endregion

        #region コンスタラクタ
        /// <summary>
        /// reference takes precedence over referenceNoTyped for the base constructor; Texts and
        /// Privates are still unset here and are filled only by CreateAndAddToList after
        /// construction.
        /// </summary>
        public Log(SclElementMng sclMng, SclElement parent, XElement xelement,
            List<SclAttributeDefinition> sclAttributeDefinition = null, bool createXElement = false,
            Log reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null) :
            base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, reference != null ? reference : referenceNoTyped, positionReference)
        {
            //午後2017/05/23：追加する新規登録メンバーはデボルトの場合に、ADDするので、一番先に登録する。
            if (parent != null)
            {
                //親のclassに<Log>のclassとして登録する。
                GetParent().AddChild(this, 0);
            }
            OnCreated(sclMng, parent, xelement);
        }
        #endregion

        #region リスト化
        // 概要: 生成して、管理したいのリストに追加する

        // 引数:
        //   parent::親の<element>を指定する
        //   mng::sclの管理を指定する「parentが未定義の時に、必ず指定してください。」
        //   node:生成したいのものの<elementElement>
        //   logs:管理したいのリスト
        //   createXElement:<element>をつくるかどうか
        //   reference:参考としての<Log>
        //   positionReference:参考の上か下か
        //   referenceNoTyped：同じクラスにリファレンスするのインスタンスが自身の型宣言されてない場合、自身バージョンへのcast。
        // 戻り値:
        //   生成したののクラスの参考

        public static Log CreateAndAddToList(SclElement parent, XElement node, List<SclElement> logs = null, bool createXElement = false, Log reference = null, SclPosition positionReference = SclPosition.After, SclElementMng elementMng = null, SclElement referenceNoTyped = null)
        {
            Log log_ = null;
            // The parent's manager is used when there is a parent; elementMng matters only when
            // parent is null, and with neither the result is null.
            var mng = parent != null ? parent.GetMng() : elementMng;
            if (mng != null)
            {
                SclAttributeDefinition sclAttributeDefinition = null;
                List<SclAttributeDefinition> sclAttributeDefinitions = new List<SclAttributeDefinition>();
                if (sclAttributeDefinitions != null)
                {
                    // desc and name are registered in that order; a null from either Create ends
                    // the method with null and no instance.
                    sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_desc, true, null);
                    if (sclAttributeDefinition != null)
                    {
                        sclAttributeDefinitions.Add(sclAttributeDefinition);
                        sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_name, true, null);
                        if (sclAttributeDefinition != null)
                        {
                            sclAttributeDefinitions.Add(sclAttributeDefinition);

                            log_ = new Log(mng, parent, node, sclAttributeDefinitions, createXElement, reference, positionReference, referenceNoTyped);
                            if (log_ != null)
                            {
                                //---------参考になるclassがあれば、それによって追加する。ないの場合に、上も下も影響なしで、Addする。

                                if (logs != null)
                                {
                                    if (reference != null)
                                    {
                                        //必ず、リストを管理してください。
                                        var index = logs.IndexOf(reference);
                                        // When reference is not in logs, IndexOf gives -1 and the
                                        // created Log is returned without entering the list.
                                        if (index != -1)
                                        {
                                            if (positionReference == SclPosition.After)
                                            {
                                                // After shifts the index past the reference; Before
                                                // inserts at the reference's own index, pushing it
                                                // back by one.
                                                index++;
                                            }
                                            logs.Insert(index, log_);
                                        }
                                    }
                                    else
                                    {
                                        // With no reference, After appends, Before goes to the
                                        // front, and any other value skips the list.
                                        if (positionReference == SclPosition.After)
                                        {
                                            logs.Add(log_);
                                        }
                                        else if (positionReference == SclPosition.Before)
                                        {
                                            logs.Insert(0, log_);
                                        }
                                    }
                                }

                                //---------子の<Text>を持ったの場合に、親の下つけて、作成する。

                                log_.Texts = Text.LoadAndCreateList(node, log_);
                                // Private children are loaded right after the Text children, both
                                // from node and both with the new Log as parent.
                                log_.Privates = Private.LoadAndCreateList(node, log_);
                            }
                        }
                    }
                }
            }
            return log_;
        }
        #endregion
        //解説:Xmlからインスタンスを作成して、リスト化して、親の<Text>を判断しながら、Addしてください。
        //・引数parentElement=xmlのデータ
        //・引数parentItem=parentItem
        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
        {
            List<SclElement> logs = null;
            // A null parentElement means a null result and no declaration; otherwise parentItem
            // must not be null, because DeclareElement is called on it.
            if (parentElement != null)
            {
                //作ったXelementをリストに追加する

                var xElements = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_Log);
                // The list is declared before it is filled, so the list parentItem holds is the
                // one the loop fills.
                logs = new List<SclElement>();
                //このパースになった事を知らせる

                parentItem.DeclareElement(SclDef.SCL_E_Log, logs, false, false);

                // Elements finds only direct children with the namespaced Log name; each is
                // appended in document order with default arguments, so no new XML is created.
                foreach (XElement xElement in xElements)
                {
                    CreateAndAddToList(parentItem, xElement, logs);
                }
            }

            return logs;
        }

    }
}
