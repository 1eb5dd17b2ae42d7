/*
 * Wraps one LogSettings element of an SCL document with five string attribute properties and no
 * typed child lists. LoadAndCreateList collects LogSettings children of a parent XML element and
 * passes each to CreateAndAddToList, which registers the five attribute definitions, constructs
 * the instance and places it in the caller's list. Unlike the element types with children, nothing
 * further is loaded from the node. Duplicate runs a deep copy of the XML back through
 * CreateAndAddToList, and GetServices returns the parent cast to Services.
 */
using System.Collections.Generic;
using System.Xml.Linq;

namespace SclMng.Core
{
    /// <summary>
    /// No child lists are kept, so any child elements inside the XML are not turned into objects by
    /// this class.
    /// </summary>
    public class LogSettings : SclElement
    {
        #region 第1世代:<Element>の中の値を操作する

        // 概要: ＸＭＬ要素のテキスト値を返す。

        // 戻り値:
        //     各クラスの<Element>の中のvalue値を文字列で返す。
        public string GetValue()
        {
            // XElement.Value concatenates the text of this element and all descendants.
            return GetXElement().Value;
        }

        // 概要: ＸＭＬ要素のテキスト値を置変える。

        // 引数:
        //   s:
        //     置き変えた後のテキスト下文字列を入れてください。
        public void SetValue(string s)
        {
            // The new text goes to SclOperation.EChange with the base's change-set value and
            // number rather than straight into the XElement.
            SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s);
        }
        #endregion

        #region SCLで拡張された属性からアクセスする

        /// <summary>
        /// The five properties here, cbName, datSet, intgPd, logEna and trgOps, match the
        /// definitions CreateAndAddToList registers, and each reads or writes one attribute through
        /// the base GetAttribute and SetAttribute.
        /// </summary>
        public string SclAcbName
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_cbName);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_cbName, value);
            }
        }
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
        /// <summary>
        /// trgOps here is a plain attribute string on this element, not a child element list.
        /// </summary>
        public string SclAtrgOps
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_trgOps);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_trgOps, value);
            }
        }
        #endregion

        #region 親子関係
        // 概要: 親の<Services>要素。

        // 戻り値:
        // 親タグのclass型を返す。
        public Services GetServices()
        {
            // The as cast returns null when there is no parent or the parent is another SclElement
            // type.
            return GetParent() as Services;
        }
        #endregion

        #region 複製
        //解説: 過去のSCL雛形を検索して、そのLogSettingsを見つけたから、使われたい場合
        //引数:
        //      reference:指定したい<LogSettings>です。
        //      positionReference: 上或いは下も指定できる。
        public LogSettings Duplicate(SclElement sclElement = null, LogSettings reference = null, SclPosition positionReference = SclPosition.After)
        {
            // Returns null when there is no parent or no list under the LogSettings key; otherwise
            // a new LogSettings built from a copy of this element's XML.
            LogSettings logSettings = null;
            // sclElement selects the list the copy joins, and the copy is created under it.
            var parent = sclElement == null ? GetParent() : sclElement;
            if (parent != null)
            {
                var logSettingss = parent.GetList(SclDef.SCL_E_LogSettings);
                if (logSettingss != null)
                {
                    // The XElement copy constructor deep-copies the element with its attributes
                    // and descendants, so no XML nodes are shared with the original.
                    XElement xElement = new XElement(GetXElement());
                    if (xElement != null)
                    {
                        // Example with [A, B] and reference B: After gives [A, B, copy] and Before
                        // gives [A, copy, B]; with no reference, After appends and Before inserts
                        // first.
                        logSettings = CreateAndAddToList(parent, xElement, logSettingss, true, reference, positionReference, null, null);
                    }
                }
            }
            return logSettings;
        }
        #endregion

        #region コンスタラクタ
        /// <summary>
        /// A typed reference takes precedence over referenceNoTyped for the base constructor.
        /// </summary>
        public LogSettings(SclElementMng sclMng, SclElement parent, XElement xelement,
            List<SclAttributeDefinition> sclAttributeDefinition = null, bool createXElement = false,
            LogSettings reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null) :
            base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, reference != null ? reference : referenceNoTyped, positionReference)
        {
            //午後2017/05/23：追加する新規登録メンバーはデボルトの場合に、ADDするので、一番先に登録する。
            if (parent != null)
            {
                //親のclassに<LogSettings>のclassとして登録する。
                GetParent().AddChild(this, 0);
            }
            // OnCreated runs after the base constructor and the registration with the parent.
            OnCreated(sclMng, parent, xelement);
        }
        #endregion

        #region リスト化
        // 概要: 生成して、管理したいのリストに追加する

        // 引数:
        //   parent::親の<element>を指定する
        //   mng::sclの管理を指定する「parentが未定義の時に、必ず指定してください。」
        //   node:生成したいのものの<elementElement>
        //   logSettingss:管理したいのリスト
        //   createXElement:<element>をつくるかどうか
        //   reference:参考としての<LogSettings>
        //   positionReference:参考の上か下か
        //   referenceNoTyped：同じクラスにリファレンスするのインスタンスが自身の型宣言されてない場合、自身バージョンへのcast。
        // 戻り値:
        //   生成したののクラスの参考

        public static LogSettings CreateAndAddToList(SclElement parent, XElement node, List<SclElement> logSettingss = null, bool createXElement = false, LogSettings reference = null, SclPosition positionReference = SclPosition.After, SclElementMng elementMng = null, SclElement referenceNoTyped = null)
        {
            LogSettings logSettings_ = null;
            // The parent's manager is used when parent is set; elementMng counts only without a
            // parent, and with neither the method returns null.
            var mng = parent != null ? parent.GetMng() : elementMng;
            if (mng != null)
            {
                SclAttributeDefinition sclAttributeDefinition = null;
                List<SclAttributeDefinition> sclAttributeDefinitions = new List<SclAttributeDefinition>();
                if (sclAttributeDefinitions != null)
                {
                    // Definitions are created in the order cbName, datSet, intgPd, logEna, trgOps;
                    // a null from any Create ends the method with null and no instance.
                    sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_cbName, true, null);
                    if (sclAttributeDefinition != null)
                    {
                        sclAttributeDefinitions.Add(sclAttributeDefinition);
                        sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_datSet, true, null);
                        if (sclAttributeDefinition != null)
                        {
                            sclAttributeDefinitions.Add(sclAttributeDefinition);
                            sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_intgPd, true, null);
                            if (sclAttributeDefinition != null)
                            {
                                sclAttributeDefinitions.Add(sclAttributeDefinition);
                                sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_logEna, true, null);
                                if (sclAttributeDefinition != null)
                                {
                                    sclAttributeDefinitions.Add(sclAttributeDefinition);
                                    sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_trgOps, true, null);
                                    if (sclAttributeDefinition != null)
                                    {
                                        sclAttributeDefinitions.Add(sclAttributeDefinition);

                                        logSettings_ = new LogSettings(mng, parent, node, sclAttributeDefinitions, createXElement, reference, positionReference, referenceNoTyped);
                                        if (logSettings_ != null)
                                        {
                                            //---------参考になるclassがあれば、それによって追加する。ないの場合に、上も下も影響なしで、Addする。

                                            if (logSettingss != null)
                                            {
                                                if (reference != null)
                                                {
                                                    //必ず、リストを管理してください。
                                                    var index = logSettingss.IndexOf(reference);
                                                    // A reference that is not in the list gives -1, and
                                                    // the created instance is returned without being put
                                                    // in the list.
                                                    if (index != -1)
                                                    {
                                                        if (positionReference == SclPosition.After)
                                                        {
                                                            // After moves the insert point past the reference;
                                                            // Before inserts at the reference's own index.
                                                            index++;
                                                        }
                                                        logSettingss.Insert(index, logSettings_);
                                                    }
                                                }
                                                else
                                                {
                                                    // With no reference, After appends, Before inserts
                                                    // at the front, and other values leave the list
                                                    // unchanged.
                                                    if (positionReference == SclPosition.After)
                                                    {
                                                        logSettingss.Add(logSettings_);
                                                    }
                                                    else if (positionReference == SclPosition.Before)
                                                    {
                                                        logSettingss.Insert(0, logSettings_);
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
            return logSettings_;
        }
        #endregion
        //解説:Xmlからインスタンスを作成して、リスト化して、親の<Text>を判断しながら、Addしてください。
        //・引数parentElement=xmlのデータ
        //・引数parentItem=parentItem
        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
        {
            List<SclElement> logSettingss = null;
            // A null parentElement returns null and declares nothing; otherwise parentItem must be
            // non-null, as DeclareElement is called on it.
            if (parentElement != null)
            {
                //作ったXelementをリストに追加する

                var xElements = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_LogSettings);
                // This list is declared with true as the last flag, where the other loaders in
                // this document pass false; it is declared before the loop, so parentItem holds
                // the list that the loop fills.
                logSettingss = new List<SclElement>();
                //このパースになった事を知らせる

                parentItem.DeclareElement(SclDef.SCL_E_LogSettings, logSettingss, false,true);

                // Only direct children with the SCL-namespace LogSettings name are visited, in
                // document order, and each is appended with default arguments.
                foreach (XElement xElement in xElements)
                {
                    CreateAndAddToList(parentItem, xElement, logSettingss);
                }
            }

            // A parent with no LogSettings children yields an empty, declared list rather than
            // null.
            return logSettingss;
        }
    }
}
