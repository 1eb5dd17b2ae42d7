/*
 * Wraps one LNodeType element of an SCL document and keeps three typed child lists, for its Text,
 * Private and DO children, next to the XML. Loading starts in LoadAndCreateList, which finds each
 * matching child of a parent XML element and hands it to CreateAndAddToList. That method builds
 * the attribute definitions, runs the constructor, places the instance in the caller's list and
 * then loads the three child lists from the same node. The Add, Remove and Get methods work on
 * those lists, so they rely on CreateAndAddToList having filled them, and Duplicate sends a deep
 * copy of the XML back through the same creation path.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Xml.Linq;

namespace SclMng.Core
{
    /// <summary>
    /// Each instance ties one XML element to its parent SclElement; attribute access, the parent
    /// link and child removal come from the SclElement base, and this class adds the typed child
    /// lists.
    /// </summary>
    public class LNodeType : SclElement
    {
        //役場:<LNodeType>の下にある<Text>子要素。
        private List<SclElement> Texts;

        //役場:<LNodeType>の下にある<Private>子要素。
        private List<SclElement> Privates;

        //役場:<LNodeType>の下にある<DO>子要素。
        private List<SclElement> DOs;

        #region 第1世代:<Element>の中の値を操作する

        // 概要: ＸＭＬ要素のテキスト値を返す。

        // 戻り値:
        //     各クラスの<Element>の中のvalue値を文字列で返す。
        public string GetValue()
        {
            // XElement.Value joins the text of this element and of all its descendant elements, so
            // a node with child elements returns their text run together, not only its own text.
            return GetXElement().Value;
        }

        // 概要: ＸＭＬ要素のテキスト値を置変える。

        // 引数:
        //   s:
        //     置き変えた後のテキスト下文字列を入れてください。
        public void SetValue(string s)
        {
            // The new text goes to SclOperation.EChange together with the change-set value and
            // number taken from the base, rather than being assigned to the XElement here.
            SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s);
        }
        #endregion

        #region SCLで拡張された属性からアクセスする

        /// <summary>
        /// Each property below reads or writes one attribute through the base GetAttribute and
        /// SetAttribute, keyed by an SclDef name; these are the same four names, desc, id, iedType
        /// and lnClass, that CreateAndAddToList registers as attribute definitions.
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
        public string SclAid
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_id);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_id, value);
            }
        }
        // 概要: SCLの属性「iedType」機能を入手でき、設定できる。
        // 戻り値:
        //     返回string，SclAiedType
        // 作成日::2018/06/18
        public string SclAiedType
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_iedType);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_iedType, value);
            }
        }
        // 概要: SCLの属性「lnClass」機能を入手でき、設定できる。
        // 戻り値:
        //     返回string，SclAlnClass
        // 作成日::2018/06/18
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
        #endregion

        #region 親子関係
        // 概要: 親の<DataTypeTemplates>要素。

        // 戻り値:
        // 親タグのclass型を返す。
        public DataTypeTemplates GetDataTypeTemplates()
        {
            // The as cast yields null when there is no parent or when the parent is another
            // SclElement type, so callers must check the result.
            return GetParent() as DataTypeTemplates;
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
            // Passes this instance as parent and its own Texts list, so the new Text lands in that
            // list; createXElement is true, and the manager argument is null because a parent is
            // supplied.
            return Text.CreateAndAddToList(this, node, Texts, true, reference, positionReference, null, referenceNoTyped);
        }
        // 概要: 子の<Text>を削除する

        // 引数:
        //   Text.text:削除したい命令のComd

        // 戻り値:
        //     削除したい命令のElementを返却する。もし、当たってない場合にはnullを返却する。
        public XElement RemoveText(Text text)
        {
            // The entry leaves the typed list before the base RemoveChild runs, and List.Remove
            // leaves the list unchanged when the item is not in it; the returned XElement is
            // whatever RemoveChild returns.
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
            Privates.Remove(private_);
            var parent = GetParent();
            return RemoveChild(private_);
        }
        #endregion

        #region 第成世代:子の<DO>を操作する．
        // 概要: 子の<DO>を追加する
        // 解説:子の<DO>を追加して、管理したいのリストに追加し、XML文にも追加して、指定されたの場所にデータを挿入する。
        // 引数:
        //   node:追加したい命令のElement
        //   dO:目安なのcomd
        // 　positionReference:目安なのの上につけでいるか下つけるか（After：後 ， Back：前）
        // 　referenceNoTyped：<DO>の子要素自体。
        //
        // 戻り値:
        //     <DO>です。
        public DO AddDO(XElement node, DO reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            // Same path as AddText, aimed at the DOs list.
            return DO.CreateAndAddToList(this, node, DOs, true, reference, positionReference, null, referenceNoTyped);
        }
        // 概要: 子の<DO>を削除する

        // 引数:
        //   DO.dO:削除したい命令のComd

        // 戻り値:
        //     削除したい命令のElementを返却する。もし、当たってない場合にはnullを返却する。
        public XElement RemoveDO(DO dO)
        {
            DOs.Remove(dO);
            var parent = GetParent();
            return RemoveChild(dO);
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
            // Only exactly one Text counts: with none, or with two or more, the result is null,
            // and the as cast also gives null if the single entry is not a Text.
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
            // A new list is built on every call, so callers get a read-only snapshot they cannot
            // use to change Privates; its count equals Privates.Count, and any entry that is not a
            // Private shows up as null.
            var privates = new List<Private>();
            foreach (SclElement sclElement in Privates)
            {
                privates.Add(sclElement as Private);
            }
            return privates.AsReadOnly();
        }
        #endregion

        #region 第成世代:子の<DO>を取得する．

        // 概要: 子の<DO>を取得する
        // 作成日::2018/09/04
        // 引数:
        //   なし

        // 戻り値:
        //   子の<DO>を取ります。複数の<DO>を取得できれば、全部取得できる。
        public ReadOnlyCollection<DO> GetDOs()
        {
            // Same snapshot approach as GetPrivates, applied to the DOs list.
            var dOs = new List<DO>();
            foreach (SclElement sclElement in DOs)
            {
                dOs.Add(sclElement as DO);
            }
            return dOs.AsReadOnly();
        }
        #endregion

        #region 複製
        //解説: 過去のSCL雛形を検索して、そのLNodeTypeを見つけたから、使われたい場合
        //引数:
        //      reference:指定したい<LNodeType>です。
        //      positionReference: 上或いは下も指定できる。
        public LNodeType Duplicate(SclElement sclElement = null, LNodeType reference = null, SclPosition positionReference = SclPosition.After)
        {
            // Returns null when there is no parent or the parent has no list under the LNodeType
            // key; otherwise the result is a new LNodeType, with its own child lists, built from a
            // copy of this element's XML.
            LNodeType lNodeType = null;
            // An explicit sclElement chooses which list receives the copy, and the copy is
            // created under it.
            var parent = sclElement == null ? GetParent() : sclElement;
            if (parent != null)
            {
                // Looks the list up by the same element-name key that LoadAndCreateList declares
                // its list under, so the copy joins the siblings that were loaded from XML.
                var lNodeTypes = parent.GetList(SclDef.SCL_E_LNodeType);
                if (lNodeTypes != null)
                {
                    // The XElement copy constructor deep-copies attributes and descendants, so the
                    // duplicate and its children share no XML nodes with this element.
                    XElement xElement = new XElement(GetXElement());
                    if (xElement != null)
                    {
                        // Example with the list [A, B, C] and reference B: After gives [A, B,
                        // copy, C] and Before gives [A, copy, B, C]; with no reference, After
                        // appends and Before puts the copy first.
                        lNodeType = CreateAndAddToList(parent, xElement, lNodeTypes, true, reference, positionReference, null, null);
                    }
                }
            }
            return lNodeType;
        }
        #endregion

        #region コンスタラクタ
        /// <summary>
        /// A typed reference wins over referenceNoTyped when both are given, and the chosen one
        /// goes to the base with positionReference. The typed child lists are still null while this
        /// runs, since CreateAndAddToList fills them only after the constructor returns.
        /// </summary>
        public LNodeType(SclElementMng sclMng, SclElement parent, XElement xelement,
            List<SclAttributeDefinition> sclAttributeDefinition = null, bool createXElement = false,
            LNodeType reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null) :
            base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, reference != null ? reference : referenceNoTyped, positionReference)
        {
            //午後2017/05/23：追加する新規登録メンバーはデボルトの場合に、ADDするので、一番先に登録する。
            if (parent != null)
            {
                //親のclassに<LNodeType>のclassとして登録する。
                GetParent().AddChild(this, 0);
            }
            // OnCreated runs last, after the base constructor and after the registration with the
            // parent.
            OnCreated(sclMng, parent, xelement);
        }
        #endregion

        #region リスト化
        // 概要: 生成して、管理したいのリストに追加する

        // 引数:
        //   parent::親の<element>を指定する
        //   mng::sclの管理を指定する「parentが未定義の時に、必ず指定してください。」
        //   node:生成したいのものの<elementElement>
        //   lNodeTypes:管理したいのリスト
        //   createXElement:<element>をつくるかどうか
        //   reference:参考としての<LNodeType>
        //   positionReference:参考の上か下か
        //   referenceNoTyped：同じクラスにリファレンスするのインスタンスが自身の型宣言されてない場合、自身バージョンへのcast。
        // 戻り値:
        //   生成したののクラスの参考

        public static LNodeType CreateAndAddToList(SclElement parent, XElement node, List<SclElement> lNodeTypes = null, bool createXElement = false, LNodeType reference = null, SclPosition positionReference = SclPosition.After, SclElementMng elementMng = null, SclElement referenceNoTyped = null)
        {
            LNodeType lNodeType_ = null;
            // A given parent supplies the manager and elementMng is then ignored; with no parent,
            // elementMng must be set, otherwise nothing is created and null is returned.
            var mng = parent != null ? parent.GetMng() : elementMng;
            if (mng != null)
            {
                SclAttributeDefinition sclAttributeDefinition = null;
                List<SclAttributeDefinition> sclAttributeDefinitions = new List<SclAttributeDefinition>();
                if (sclAttributeDefinitions != null)
                {
                    // The definitions are built in the fixed order desc, id, iedType, lnClass,
                    // each with the same flag and a null third argument; if any Create returns
                    // null, the method stops and returns null without constructing the instance.
                    sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_desc, true, null);
                    if (sclAttributeDefinition != null)
                    {
                        sclAttributeDefinitions.Add(sclAttributeDefinition);
                        sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_id, true, null);
                        if (sclAttributeDefinition != null)
                        {
                            sclAttributeDefinitions.Add(sclAttributeDefinition);
                            sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_iedType, true, null);
                            if (sclAttributeDefinition != null)
                            {
                                sclAttributeDefinitions.Add(sclAttributeDefinition);
                                sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_lnClass, true, null);
                                if (sclAttributeDefinition != null)
                                {
                                    sclAttributeDefinitions.Add(sclAttributeDefinition);

                                    lNodeType_ = new LNodeType(mng, parent, node, sclAttributeDefinitions, createXElement, reference, positionReference, referenceNoTyped);
                                    if (lNodeType_ != null)
                                    {
                                        //---------参考になるclassがあれば、それによって追加する。ないの場合に、上も下も影響なしで、Addする。

                                        if (lNodeTypes != null)
                                        {
                                            if (reference != null)
                                            {
                                                //必ず、リストを管理してください。
                                                var index = lNodeTypes.IndexOf(reference);
                                                // A reference that is not in the list gives -1; the
                                                // new instance is then still created and returned,
                                                // but it is not put in the list.
                                                if (index != -1)
                                                {
                                                    if (positionReference == SclPosition.After)
                                                    {
                                                        // After moves the insert point one past the
                                                        // reference; Before keeps it, so the new item takes
                                                        // the reference's slot and pushes the reference down
                                                        // by one.
                                                        index++;
                                                    }
                                                    lNodeTypes.Insert(index, lNodeType_);
                                                }
                                            }
                                            else
                                            {
                                                // With no reference, After appends and Before
                                                // inserts at the front; any other position value
                                                // leaves the list unchanged.
                                                if (positionReference == SclPosition.After)
                                                {
                                                    lNodeTypes.Add(lNodeType_);
                                                }
                                                else if (positionReference == SclPosition.Before)
                                                {
                                                    lNodeTypes.Insert(0, lNodeType_);
                                                }
                                            }
                                        }

                                        //---------子の<Text>を持ったの場合に、親の下つけて、作成する。

                                        lNodeType_.Texts = Text.LoadAndCreateList(node, lNodeType_);
                                        // The Text list was loaded from node just above; the
                                        // Private and DO lists follow from the same node, after
                                        // list placement, each with the new instance as parent.
                                        lNodeType_.Privates = Private.LoadAndCreateList(node, lNodeType_);
                                        lNodeType_.DOs = DO.LoadAndCreateList(node, lNodeType_);
                                    }
                                }
                            }
                        }
                    }
                }
            }
            return lNodeType_;
        }
        #endregion
        //解説:Xmlからインスタンスを作成して、リスト化して、親の<Text>を判断しながら、Addしてください。
        //・引数parentElement=xmlのデータ
        //・引数parentItem=parentItem
        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
        {
            List<SclElement> lNodeTypes = null;
            // A null parentElement returns null and declares nothing; otherwise parentItem must be
            // non-null, since DeclareElement is called on it.
            if (parentElement != null)
            {
                //作ったXelementをリストに追加する

                var xElements = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_LNodeType);
                // The empty list is declared to parentItem before any item is added, so the list
                // parentItem holds is the same instance the loop below fills.
                lNodeTypes = new List<SclElement>();
                //このパースになった事を知らせる

                parentItem.DeclareElement(SclDef.SCL_E_LNodeType, lNodeTypes, false, false);

                // Elements yields only direct children carrying the SCL-namespace LNodeType name,
                // in document order; deeper matches are not visited.
                foreach (XElement xElement in xElements)
                {
                    // Each child uses the defaults, with no new XML element, no reference and
                    // After, so items are appended in document order and the manager comes from
                    // parentItem.
                    CreateAndAddToList(parentItem, xElement, lNodeTypes);
                }
            }

            // A parent with no matching children still yields an empty, declared list rather than
            // null.
            return lNodeTypes;
        }

    }
}
