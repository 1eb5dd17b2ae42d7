/*
 * Adds a GOOSE subscription to an IED as a transformation plugin. TransformationStart stores the
 * SCL root and accepts only an Edition 1 schema with category CAT_1. TransformationUpdate decodes
 * the string parameters into a Param and, when every value present was accepted, calls
 * GoPx4xAddGooseSubscribing. That method merges six DOTypes and one generated LNodeType into the
 * DataTypeTemplates, skipping any id already there, then passes the logical device, LN and VI
 * settings to IED_Px34x.SetGooseSubcribing. SclRoot_ is set only by TransformationStart, so that
 * call must come before any update.
 */
namespace SclMng.Plugin.Tr
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Text;
    using System.Xml.Linq;

    using NLog;

    using SclMng.Core;

    /// <summary>
    /// Parameter to configure new VI:
    /// Evaluate expression type
    /// Evaluate expression value
    /// Quality value on evaluate expression error
    /// Default value.
    /// </summary>
    public class Px34xGosSubAdd : SclMngTBase
    {
        private static Logger logger = LogManager.GetCurrentClassLogger();

        /// <summary>
        /// Parameter for LDdevice Name (Inst, Key or Iedname
        /// </summary>
        private static readonly string ParamNameLDeviceInst = "LDeviceInst";

        /// <summary>
        /// DecodeParameter looks up the keys below. LNprefix, LNclass and LNinst fill the LN
        /// settings, and the four keys after LNinst fill the VI settings.
        /// </summary>
        private static readonly string ParamNameLNprefix = "LNprefix";

        private static readonly string ParamNameLNclass = "LNclass";

        private static readonly string ParamNameLNinst = "LNinst";

        /// <summary>
        ///  Evaluation Expression type for regual value
        /// </summary>
        private static readonly string ParamNameEvalExpType = "EvalExpType";

        /// <summary>
        ///  EvaluationExpression value for regual value
        /// </summary>
        private static readonly string ParamNameEvalExpVal = "EvalExpVal";

        /// <summary>
        /// Default value for quality when Error is detectde in EvalExpression
        /// </summary>
        private static readonly string ParamNameQualBits = "QualBits";

        /// <summary>
        /// Default Value
        /// </summary>
        private static readonly string ParamNameDefVal = "DefVal";

        /// <summary>
        /// Root being transformed. TransformationStart assigns it and the template helpers use it
        /// to reach DataTypeTemplates and count changes, so it stays null until that call.
        /// </summary>
        private SclRoot SclRoot_;
        private string NoSclStream;
        
        /// <summary>
        /// LNodeType template filled by BuildXmlLNodeType. {0} is the input count and makes the id
        /// differ per count, {1} holds the repeated InRef/Ind DO pairs, and {2} is the lnClass
        /// taken from the LNclass parameter.
        /// </summary>
        private const string xmlLNodeType = @"
<DataTypeTemplates xmlns = ""http://www.iec.ch/61850/2003/SCL"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" name = ""root""> 
            <LNodeType id = ""GGIO_IND_{0}_INREF"" desc=""Generic process I/O"" lnClass=""{2}"">
			<DO name = ""NamPlt"" type=""LPL_LN""/>
			<DO name = ""Beh"" type=""ENS_BEH""/>
			<DO name = ""Health"" type=""ENS_HEALTH""/>
			<DO name = ""Mod"" type=""ENC_MOD""/>
{1}
             </LNodeType>
             </DataTypeTemplates>"
        ;

        /// <summary>
        /// One InRef/Ind pair, where {0} is the 1-based input number. The pair refers to the
        /// ORG_SRC and SPS_D types defined in xmlDOType.
        /// </summary>
        private const string xmlDOIndXXInLnType = @"
        <DO name = ""InRef{0}"" type=""ORG_SRC""/>
		<DO name = ""Ind{0}"" type=""SPS_D""/>
"
       ;

        private const string xmlDOType1 = @"
<DataTypeTemplates xmlns = ""http://www.iec.ch/61850/2003/SCL"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" name = ""root""> 
    <DOType id=""ENC_MOD"" desc=""Controllable enumerated status(w.r.t Mode)"" cdc=""ENC"">
			<DA name = ""stVal"" bType=""Enum"" type=""ModKind"" dchg=""true"" fc=""ST""/>
			<DA name = ""q"" bType=""Quality"" qchg=""true"" fc=""ST""/>
			<DA name = ""t"" bType=""Timestamp"" fc=""ST""/>
			<DA name = ""ctlModel"" bType=""Enum"" type=""CtlModelKind"" dchg=""true"" fc=""CF""/>
		</DOType>
      </DataTypeTemplates>"
         ;

        /// <summary>
        /// The six DOTypes named by the DOs of the generated LNodeType. AddDOType inserts only
        /// those whose id the templates do not already hold.
        /// </summary>
        private const string xmlDOType = @"
<DataTypeTemplates xmlns = ""http://www.iec.ch/61850/2003/SCL"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" name = ""root""> 
    <DOType id=""ENC_MOD"" desc=""Controllable enumerated status(w.r.t Mode)"" cdc=""ENC"">
			<DA name = ""stVal"" bType=""Enum"" type=""ModKind"" dchg=""true"" fc=""ST""/>
			<DA name = ""q"" bType=""Quality"" qchg=""true"" fc=""ST""/>
			<DA name = ""t"" bType=""Timestamp"" fc=""ST""/>
			<DA name = ""ctlModel"" bType=""Enum"" type=""CtlModelKind"" dchg=""true"" fc=""CF""/>
		</DOType>
		<DOType id = ""ENS_BEH"" desc=""Enumerated status (w.r.t Behaviour)"" cdc=""ENS"">
			<DA name = ""stVal"" bType=""Enum"" type=""BehKind"" dchg=""true"" fc=""ST""/>
			<DA name = ""q"" bType=""Quality"" qchg=""true"" fc=""ST""/>
			<DA name = ""t"" bType=""Timestamp"" fc=""ST""/>
		</DOType>
		<DOType id = ""ENS_HEALTH"" desc=""Enumerated status(w.r.t health)"" cdc=""ENS"">
			<DA name = ""stVal"" bType=""Enum"" type=""HealthKind"" dchg=""true"" fc=""ST""/>
			<DA name = ""q"" bType=""Quality"" qchg=""true"" fc=""ST""/>
			<DA name = ""t"" bType=""Timestamp"" fc=""ST""/>
		</DOType>
		<DOType id = ""SPS_D"" desc=""Standard Single Point Status (with Description)"" cdc=""SPS"">
			<DA name = ""stVal"" bType=""BOOLEAN"" dchg=""true"" fc=""ST""/>
			<DA name = ""q"" bType=""Quality"" qchg=""true"" fc=""ST""/>
			<DA name = ""t"" bType=""Timestamp"" fc=""ST""/>
			<DA name = ""d"" bType=""VisString255"" fc=""DC""/>
		</DOType>
		<DOType id = ""ORG_SRC"" desc=""Object reference setting"" cdc=""ORG"">
			<DA name = ""setSrcRef"" bType=""ObjRef"" dchg=""true"" fc=""SP""/>
			<DA name = ""setSrcCB"" bType=""ObjRef"" dchg=""true"" fc=""SP""/>
		</DOType>
		<DOType id = ""LPL_LN"" desc=""Standard Logical Node Name Plate"" cdc=""LPL"">
			<DA name = ""vendor"" bType=""VisString255"" fc=""DC""/>
			<DA name = ""swRev"" bType=""VisString255"" fc=""DC""/>
			<DA name = ""d"" bType=""VisString255"" fc=""DC""/>
		</DOType>
      </DataTypeTemplates>"
 ;

        /// <summary>
        /// Registers the plugin identity: reference 1/204, version 1.0, custom-parameter origin,
        /// plus the name and description shown for it.
        /// </summary>
        public Px34xGosSubAdd()                 
        {
            SclTransformationPluginReference transformationPluginReference = SclTransformationPluginReference.Build(1, 204);
            SclTransformationPluginVersion transformationPluginVersion = SclTransformationPluginVersion.Build(1, 0);
            SclTransformationPluginKey transformationKey = SclTransformationPluginKey.Build(transformationPluginReference, transformationPluginVersion);

            SclTransformationPluginId_ = SclTransformationUpdatePluginId.Build(transformationKey, SclTransformationDefinition.SCL_TRANSFORMATION_UPDATE_ORIGIN.CUSTOM_PARAM, "Px34xAddGosSub", "Add Goose Subcription on Px4x or Px3x ");
        }

        /// <summary>
        /// Example: nbInd 2 and lnType GGIO give id GGIO_IND_2_INREF with lnClass GGIO, the four
        /// fixed DOs, then InRef1, Ind1, InRef2 and Ind2. With nbInd 0 the loop does not run and
        /// only the fixed DOs remain.
        /// </summary>
        private string BuildXmlLNodeType(uint nbInd, string lnType)
        {
            // The capacity is only a sizing hint of one fragment per input; the builder still
            // grows when the formatted numbers lengthen the text.
            StringBuilder sb = new StringBuilder(xmlDOIndXXInLnType.Length * (int)nbInd);

            for (var indNo = 1; indNo <= nbInd; indNo++)
            {
                sb.AppendFormat(xmlDOIndXXInLnType, indNo);
            }

            // The only braces in these templates are the placeholders, so String.Format fills them
            // with no escaping needed.
            return String.Format(xmlLNodeType, nbInd, sb.ToString(), lnType);
        }

        /// <summary>
        /// Parses the generated LNodeType and inserts it after the last existing LNodeType, unless
        /// one with the same id exists. Last() throws when the templates hold no LNodeType, so at
        /// least one must be present.
        /// </summary>
        private void AddLNodeType(DataTypeTemplates dtt, SclElement parentSElement, uint  nbInd, string lnType)
        {
            // load XmlDocument
            XDocument doc = XDocument.Parse(BuildXmlLNodeType(nbInd, lnType));
            //Find LNodeType with max ind
            LNodeType lNodeTypeParent = dtt.GetLNodeTypes().Last(); // use First of Last as the order is reversed

            List<SclElement> sclElements = SclMng.Core.LNodeType.LoadAndCreateList(doc.Root, parentSElement);
            //reverse sclElements so that the last LNodType comes first
            sclElements.Reverse();
            // Every element is placed after the same anchor and the list was reversed first, so
            // the first template element is the last one inserted.
            foreach (SclElement sclElement in sclElements)
            {
                string newId = (string)sclElement.GetXElement().Attribute("id");
                // Any existing LNodeType with a matching id causes the element to be skipped. The
                // id carries the input count, so an IED with a different maximum VI count gets its
                // own LNodeType.
                if (dtt.GetLNodeTypes().Any(t => (string)t.GetXElement().Attribute("id") == newId))
                {
                    continue;
                }
                // Only inserted elements reach this point, so a run in which every id already
                // exists leaves the change-set number unchanged.
                dtt.AddLNodeType(sclElement.GetXElement(), lNodeTypeParent, SclElement.SclPosition.SELEM_POSITION_AFTER, null);
                // Inccrement modification count to enable save
                SclRoot_.IncSclChangeSetNo();
            }
        }

        /// <summary>
        /// Add NEw set of DOType
        /// - Ena_MOD if not existing 
        /// - SPS to GGIO_IND_XX
        /// - ORG to GGIO_IND_XX
        /// - LPL to GGIO_IND_XX
        /// </summary>
        /// <param name="dtt"></param>
        /// <param name="parentSElement"></param>
        private void AddDOType(DataTypeTemplates dtt, SclElement parentSElement)
        {
            // load XmlDocument
            XDocument doc = XDocument.Parse(xmlDOType);
            //Find LNodeType with max ind
            DOType doTypeParent = dtt.GetDOTypes().Last(); // use First of Last as the order is reversed
            // Last() throws on an empty sequence. The templates need at least one DOType.

            List<SclElement> sclElements = SclMng.Core.DOType.LoadAndCreateList(doc.Root, parentSElement);
            //reverse sclElements so that the last doTypeParent comes first
            sclElements.Reverse();
            // Follows the same reversal and duplicate rule as AddLNodeType. ENC_MOD and any other
            // DOType already in the file are kept as they are and not replaced.
            foreach (SclElement sclElement in sclElements)
            {
                string newId = (string)sclElement.GetXElement().Attribute("id");
                if (dtt.GetDOTypes().Any(t => (string)t.GetXElement().Attribute("id") == newId))
                {
                    continue;
                }
                // Each loaded DOType the templates lack is inserted once, after the last DOType.
                dtt.AddDOType(sclElement.GetXElement(), doTypeParent, SclElement.SclPosition.SELEM_POSITION_AFTER, null);
                // Inccrement modification count to enable save
                SclRoot_.IncSclChangeSetNo();
            }
        }



        /// <summary>
        /// Returns the result of SetGooseSubcribing. Template additions made before that call stay
        /// in the SCL even when it returns false.
        /// </summary>
        private bool GoPx4xAddGooseSubscribing(
            IED ied,
            string paramLdInst,
            GooseSubcribing_Px34x.Param paramLN,
            VI_Px34x.Param paramVIDef
        )
        {
            IED_Px34x ied34x = new IED_Px34x(ied);
            // create DATATYPE
            DataTypeTemplates dtt = SclRoot_.GetSCL().GetDataTypeTemplates();
            // A fresh element built with null arguments serves only as the parent passed to
            // LoadAndCreateList for both template loads.
            SclElement GSE_Al = new SclElement(SclElementMng.CreateSclElemMng(null), null, null, null, false, null, SclElement.SclPosition.SELEM_POSITION_AFTER);
            // The DOTypes and the LNodeType, sized from the IED's maximum VI count, are added
            // before the subscription is written, so the new types exist when SetGooseSubcribing runs.
            AddDOType(dtt, GSE_Al);
            // GetMaxVI sets the number of InRef/Ind pairs, and paramLN.LNclass becomes the lnClass
            // of the new type.
            AddLNodeType(dtt, GSE_Al, GooseSubcribing_Px34x.GetMaxVI(ied), paramLN.LNclass);
            return ied34x.SetGooseSubcribing(paramLdInst, paramLN, paramVIDef);
        }


   
        /// <summary>
        /// Analyzes SclTransformationParameterS and return a GooseSubParam
        /// Analyzes オブジェクト SclTransformationParameterS を解析し GooseParam を返します
        /// </summary>
        /// <param name="param"></param>
        /// <returns></returns>
        private Px34xGosSubAdd.Param DecodeParameter(SclTransformationParameterS param)
        {
            // Starts valid, with the defaults from the Param constructor. A missing parameter
            // keeps its default, and a null parameter set yields a valid all-default Param.
            Param paramL = new Param();

            if (param != null)
            {
                string value;
                
                //  LDeviceInst
                if ((value = param.GetValue(ParamNameLDeviceInst)) != null)
                {
                    // Each value present goes to its setter. A rejected value clears IsValid, but
                    // decoding goes on to the remaining keys, and nothing sets the flag back to
                    // true.
                    if (paramL.SetLDeviceInst(value) == false)
                    {
                        paramL.IsValid = false;
                    }
                }
                //  LNprefix
                if ((value = param.GetValue(ParamNameLNprefix)) != null)
                {
                    if (paramL.LN.SetLNprefix(value) == false)
                    {
                        paramL.IsValid = false;
                    }
                }
                //  LNClass
                if ((value = param.GetValue(ParamNameLNclass)) != null)
                {
                    if (paramL.LN.SetLNclass(value) == false)
                    {
                        paramL.IsValid = false;
                    }
                }
                
                // LNInst
                int? lnInstSource = param.GetValueInt(ParamNameLNinst);
                // Numeric parameters come back as nullable ints, so an absent one skips its setter
                // just like the string parameters.
                if (lnInstSource != null)
                {
                    if (paramL.LN.SetLNinst((int)lnInstSource) == false)
                    {
                        paramL.IsValid = false;
                    }
                }
                // EvalExp Type
                int? evalExpType = param.GetValueInt(ParamNameEvalExpType);
                if (evalExpType != null)
                {
                    if (paramL.VIDef.SetEvalExpType((int)evalExpType) == false)
                    {
                        paramL.IsValid = false;
                    }
                }
                // EvalExp Val
                int? evalExpVal = param.GetValueInt(ParamNameEvalExpVal);
                if (evalExpVal != null)
                {
                    if (paramL.VIDef.SetEvalExpVal((int)evalExpVal) == false)
                    {
                        paramL.IsValid = false;
                    }
                }

                // QualBits
                int? qualBits = param.GetValueInt(ParamNameQualBits, 2);
                if (qualBits != null)
                {
                    if (paramL.VIDef.SetQualBits((int)qualBits) == false)
                    {
                        paramL.IsValid = false;
                    }
                }
                
                // DefVal
                int? defVal = param.GetValueInt(ParamNameDefVal);
                if (defVal != null)
                {
                    if (paramL.VIDef.SetDefVal((int)defVal) == false)
                    {
                        paramL.IsValid = false;
                    }
                }
            }
            
            return paramL;
        }

        #region public Method SclMngTBase implementation
        /// <summary>
        /// Decodes the parameters only to check them. Returns true when no setter rejected a value
        /// present, and also when the parameters are null.
        /// </summary>
        public override bool ValidateParameterS(SclTransformationParameterS parameters)
        {
            Param paramL = DecodeParameter(parameters);
            
            if (paramL != null && paramL.IsValid == true)
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Keeps the root for later updates, then accepts only an Edition 1 schema with category
        /// CAT_1. The parameters are not read here.
        /// </summary>
        public override bool TransformationStart(
            SclRoot sclRoot, 
            SclTransformationDefinition.SCL_TRANSFORMATION_CAT transformationCat, 
            SclTransformationDefinition.SCL_TRANSFORMATION_UPDATE_ORIGIN updateOrigin, 
            SclTransformationParameterS param = null)
        {
            SclRoot_ = sclRoot;
            NoSclStream = SclTransformationPluginId_.FriendlyName;
            //param is not used here
            bool status = PluginUtility.CheckSclSchemaVersion(sclRoot, SclSchemaVersion.SclSchemeVersionEd1);

            // A failed schema check already yields false; if the check passes, any category other
            // than CAT_1 is refused.
            if (status == true && transformationCat != SclTransformationDefinition.SCL_TRANSFORMATION_CAT.CAT_1)
            {
                status = false;
            }
           
            return status;
        }

        /// <summary>
        /// Parameters are decoded again here, so an invalid set returns false before any template
        /// is touched. No reverse transformation is offered.
        /// </summary>
        public override bool TransformationUpdate(IED ied, SclTransformationDefinition.SCL_TRANSFORMATION_UPDATE_ORIGIN origin, out bool useReverseTransformation, SclTransformationParameterS param = null)
        {
            bool status = false;
            useReverseTransformation = false; // not yet defined
            Param paramL = DecodeParameter(param);
            if (paramL != null && paramL.IsValid == true)
            {
                status = GoPx4xAddGooseSubscribing(
                ied,
                paramL.LDeviceInst,
                paramL.LN,
                paramL.VIDef
                );
            }

            return status;
        }


        /// <summary>
        /// The result is the Edition 1 schema check alone; the category argument is never
        /// consulted.
        /// </summary>
        public override bool CanApplyTransformationUpdate(IED ied, SclTransformationDefinition.SCL_TRANSFORMATION_CAT transformationCat)
        {
            bool status = false;
            // check SCL Version
            status = PluginUtility.CheckSclSchemaVersion(ied, SclSchemaVersion.SclSchemeVersionEd1);

            if (status == true)
            {
                status = true;
            }
            return status;
        }
        #endregion

        /// <summary>
        /// Analyzes what we want to change.
        /// Create a data structure of what need to be added (DO, DA)
        /// Identify for each item where (and how) it might be added.
        /// </summary>
        internal class Param
        {
            /// <summary>
            /// Logical device instance passed to SetGooseSubcribing. It stays null when the
            /// LDeviceInst parameter is absent.
            /// </summary>
            public string LDeviceInst;
            /// <summary>
            /// VI settings filled from EvalExpType, EvalExpVal, QualBits and DefVal.
            /// </summary>
            public VI_Px34x.Param VIDef;
            /// <summary>
            /// LN settings filled from LNprefix, LNclass and LNinst. Its LNclass also becomes the
            /// class of the generated LNodeType.
            /// </summary>
            public GooseSubcribing_Px34x.Param LN;

            public bool IsValid
            {
                get;
                set;
            } = true;

            public Param()
            {
                IsValid = true;
                LDeviceInst = null;
                VIDef = new VI_Px34x.Param();
                LN = new GooseSubcribing_Px34x.Param();
            }



            /// <summary>
            /// Accepts any string, so the LDeviceInst parameter never clears IsValid.
            /// </summary>
            internal bool SetLDeviceInst(string lDeviceInst)
            {
                LDeviceInst = lDeviceInst;
                return true;
            }
        }
    }
}
