/*
 * Adds a fixed set of DOType, DAType and EnumType definitions to the DataTypeTemplates section of
 * an SCL document, inserting only those whose id is not already present. TransformationStart
 * stores the document root, runs the schema version check against Ed1 and accepts only the export
 * category; then GoPx4xTypesAdd runs the DOType, DAType and EnumType steps in that order. Each
 * step parses one of the embedded XML strings into typed elements and compares ids against the
 * existing children of the templates. SclRoot_ is shared state: the add methods read it to bump
 * the change-set number, so TransformationStart must assign it before any of them run.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;


using SclMng.Core;
using SclMng.Plugin; 

namespace SclMng.Plugin.Tr
{
    /// <summary>
    /// A transformation plugin built on SclMngTBase that fills in type definitions other elements
    /// can refer to. A new instance only carries its plugin id, and all work happens inside
    /// TransformationStart.
    /// </summary>
    public class Px4xTypesAdd : SclMngTBase
    {
        /// <summary>
        /// Root of the document being transformed, replaced at every TransformationStart call; the
        /// add methods call IncSclChangeSetNo on it once for each element they insert.
        /// </summary>
        private SclRoot SclRoot_;
        /// <summary>
        /// Set to the plugin id's friendly name at the start of each transformation.
        /// </summary>
        private string NoSclStream;


        /// <summary>
        /// Eight DOType definitions. Their DA entries refer by id to DATypes in xmlDaType
        /// (Originator and the DPC_CONTROL_* and SPC_CONTROL_NS_* control structs) and to EnumTypes
        /// in xmlEnumType (ModKind, BehKind, HealthKind, CtlModelKind). Renaming an id here or
        /// there breaks that link inside the output document. The default xmlns puts every parsed
        /// element in the SCL 2003 namespace.
        /// </summary>
        private string xmlDoType = @"
<DataTypeTemplates xmlns = ""http://www.iec.ch/61850/2003/SCL"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" name=""root""> 
    <DOType id=""ENC_MOD"" desc=""Controllable enumerated status(w.r.t Mode)"" cdc=""ENC"">
			<DA name=""stVal"" bType=""Enum"" type=""ModKind"" dchg=""true"" fc=""ST""/>
			<DA name=""q"" bType=""Quality"" qchg=""true"" fc=""ST""/>
			<DA name=""t"" bType=""Timestamp"" fc=""ST""/>
			<DA name=""ctlModel"" bType=""Enum"" type=""CtlModelKind"" dchg=""true"" fc=""CF""/>
		</DOType>
		<DOType id=""ENS_BEH"" desc=""Enumerated status (w.r.t Behaviour)"" cdc=""ENS"">
			<DA name=""stVal"" bType=""Enum"" type=""BehKind"" dchg=""true"" fc=""ST""/>
			<DA name=""q"" bType=""Quality"" qchg=""true"" fc=""ST""/>
			<DA name=""t"" bType=""Timestamp"" fc=""ST""/>
		</DOType>
		<DOType id=""ENS_HEALTH"" desc=""Enumerated status(w.r.t health)"" cdc=""ENS"">
			<DA name=""stVal"" bType=""Enum"" type=""HealthKind"" dchg=""true"" fc=""ST""/>
			<DA name=""q"" bType=""Quality"" qchg=""true"" fc=""ST""/>
			<DA name=""t"" bType=""Timestamp"" fc=""ST""/>
		</DOType>
		<DOType id=""SPS_D"" desc=""Standard Single Point Status (with Description)"" cdc=""SPS"">
			<DA name=""stVal"" bType=""BOOLEAN"" dchg=""true"" fc=""ST""/>
			<DA name=""q"" bType=""Quality"" qchg=""true"" fc=""ST""/>
			<DA name=""t"" bType=""Timestamp"" fc=""ST""/>
			<DA name=""d"" bType=""VisString255"" fc=""DC""/>
		</DOType>
		<DOType id=""ORG_SRC"" desc=""Object reference setting"" cdc=""ORG"">
			<DA name=""setSrcRef"" bType=""ObjRef"" dchg=""true"" fc=""SP""/>
			<DA name=""setSrcCB"" bType=""ObjRef"" dchg=""true"" fc=""SP""/>
		</DOType>
		<DOType id=""LPL_LN"" desc=""Standard Logical Node Name Plate"" cdc=""LPL"">
			<DA name=""vendor"" bType=""VisString255"" fc=""DC""/>
			<DA name=""swRev"" bType=""VisString255"" fc=""DC""/>
			<DA name=""d"" bType=""VisString255"" fc=""DC""/>
		</DOType>   
<DOType id=""DPC_CONTROL"" desc=""Controllable Double Point"" cdc=""DPC"">
      <DA name=""origin"" bType=""Struct"" type=""Originator"" fc=""ST"" />
      <DA name=""stVal"" bType=""Dbpos"" dchg=""true"" fc=""ST"" />
      <DA name=""q"" bType=""Quality"" qchg=""true"" fc=""ST"" />
      <DA name=""t"" bType=""Timestamp"" fc=""ST"" />
      <DA name=""stSeld"" bType=""BOOLEAN"" dchg=""true"" fc=""ST"" />
      <DA name=""ctlModel"" bType=""Enum"" type=""CtlModelKind"" dchg=""true"" fc=""CF"" />
      <DA name=""sboTimeout"" bType=""INT32U"" dchg=""true"" fc=""CF"" />
      <DA name=""SBO"" bType=""VisString129"" fc=""CO"">
        <ProtNs type=""8-MMS"">IEC 61850-8-1:2007</ProtNs>
      </DA>
      <DA name=""SBOw"" bType=""Struct"" type=""DPC_CONTROL_SelectWithValue"" fc=""CO"" />
      <DA name=""Oper"" bType=""Struct"" type=""DPC_CONTROL_Operate"" fc=""CO"" />
      <DA name=""Cancel"" bType=""Struct"" type=""DPC_CONTROL_Cancel"" fc=""CO"" />
    </DOType>
		<DOType id=""SPC_CONTROL_NS"" cdc=""SPC"" desc=""Controllable Single Point (NAME SPACE)"">
			<DA name=""origin"" fc=""ST"" bType=""Struct"" type=""Originator""/>
			<DA name=""stVal"" fc=""ST"" dchg=""true"" bType=""BOOLEAN""/>
			<DA name=""q"" fc=""ST"" qchg=""true"" bType=""Quality""/>
			<DA name=""t"" fc=""ST"" bType=""Timestamp""/>
			<DA name=""stSeld"" fc=""ST"" dchg=""true"" bType=""BOOLEAN""/>
			<DA name=""ctlModel"" fc=""CF"" dchg=""true"" bType=""Enum"" type=""CtlModelKind""/>
			<DA name=""sboTimeout"" fc=""CF"" dchg=""true"" bType=""INT32U""/>
			<DA name=""SBO"" fc=""CO"" bType=""VisString129"">
				<ProtNs type=""8-MMS"">IEC 61850-8-1:2007</ProtNs>
			</DA>
			<DA name=""SBOw"" fc=""CO"" bType=""Struct"" type=""SPC_CONTROL_NS_SelectWithValue""/>
			<DA name=""Oper"" fc=""CO"" bType=""Struct"" type=""SPC_CONTROL_NS_Operate""/>
			<DA name=""Cancel"" fc=""CO"" bType=""Struct"" type=""SPC_CONTROL_NS_Cancel""/>
		</DOType>
      </DataTypeTemplates>";

        /// <summary>
        /// Holds only the DPC_CONTROL DOType, with the same DA list as the DPC_CONTROL entry in
        /// xmlDoType. Any change to one should be reflected in the other to keep them identical.
        /// </summary>
        private string xmlDoTypeInit = @"
<DataTypeTemplates xmlns = ""http://www.iec.ch/61850/2003/SCL"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" name=""root""> 
   <DOType id=""DPC_CONTROL"" desc=""Controllable Double Point"" cdc=""DPC"">
      <DA name=""origin"" bType=""Struct"" type=""Originator"" fc=""ST"" />
      <DA name=""stVal"" bType=""Dbpos"" dchg=""true"" fc=""ST"" />
      <DA name=""q"" bType=""Quality"" qchg=""true"" fc=""ST"" />
      <DA name=""t"" bType=""Timestamp"" fc=""ST"" />
      <DA name=""stSeld"" bType=""BOOLEAN"" dchg=""true"" fc=""ST"" />
      <DA name=""ctlModel"" bType=""Enum"" type=""CtlModelKind"" dchg=""true"" fc=""CF"" />
      <DA name=""sboTimeout"" bType=""INT32U"" dchg=""true"" fc=""CF"" />
      <DA name=""SBO"" bType=""VisString129"" fc=""CO"">
        <ProtNs type=""8-MMS"">IEC 61850-8-1:2007</ProtNs>
      </DA>
      <DA name=""SBOw"" bType=""Struct"" type=""DPC_CONTROL_SelectWithValue"" fc=""CO"" />
      <DA name=""Oper"" bType=""Struct"" type=""DPC_CONTROL_Operate"" fc=""CO"" />
      <DA name=""Cancel"" bType=""Struct"" type=""DPC_CONTROL_Cancel"" fc=""CO"" />
    </DOType>
      </DataTypeTemplates>";

        /// <summary>
        /// Twenty-one DAType definitions: five triples of SelectWithValue, Operate and Cancel
        /// control structs, plus analogue, vector, range and Originator structs. The Cancel
        /// variants lack the Check BDA that the other two variants of each triple carry.
        /// Vector_Magnitude_Float, Vector_MagnitudeAngle_Float and RangeConfig_Deadband nest
        /// AnalogueValue_Float, and the Originator struct's orCat refers to OriginatorCategoryKind
        /// in xmlEnumType.
        /// </summary>
        private string xmlDaType = @"
<DataTypeTemplates xmlns = ""http://www.iec.ch/61850/2003/SCL"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" name=""root""> 
        		<DAType id=""DPC_CONTROL_SelectWithValue"" desc=""Control Object"">
			<BDA name=""ctlVal"" bType=""BOOLEAN"" desc=""Control element""/>
			<BDA name=""origin"" bType=""Struct"" type=""Originator"" desc=""Control element""/>
			<BDA name=""ctlNum"" bType=""INT8U"" desc=""Control element""/>
			<BDA name=""T"" bType=""Timestamp"" desc=""Control element""/>
			<BDA name=""Test"" bType=""BOOLEAN"" desc=""Control element""/>
			<BDA name=""Check"" bType=""Check"" desc=""Control element""/>
			<ProtNs type=""8-MMS"" >IEC 61850-8-1:2007</ProtNs>
		</DAType>
		<DAType id=""DPC_CONTROL_Operate"" desc=""Control Object"">
			<BDA name=""ctlVal"" bType=""BOOLEAN"" desc=""Control element""/>
			<BDA name=""origin"" bType=""Struct"" type=""Originator"" desc=""Control element""/>
			<BDA name=""ctlNum"" bType=""INT8U"" desc=""Control element""/>
			<BDA name=""T"" bType=""Timestamp"" desc=""Control element""/>
			<BDA name=""Test"" bType=""BOOLEAN"" desc=""Control element""/>
			<BDA name=""Check"" bType=""Check"" desc=""Control element""/>
			<ProtNs type=""8-MMS"" >IEC 61850-8-1:2007</ProtNs>
		</DAType>
		<DAType id=""DPC_CONTROL_Cancel"" desc=""Control Object"">
			<BDA name=""ctlVal"" bType=""BOOLEAN"" desc=""Control element""/>
			<BDA name=""origin"" bType=""Struct"" type=""Originator"" desc=""Control element""/>
			<BDA name=""ctlNum"" bType=""INT8U"" desc=""Control element""/>
			<BDA name=""T"" bType=""Timestamp"" desc=""Control element""/>
			<BDA name=""Test"" bType=""BOOLEAN"" desc=""Control element""/>
			<ProtNs type=""8-MMS"" >IEC 61850-8-1:2007</ProtNs>
		</DAType>
		<DAType id=""ENC_CTRL_PRV_NS_SelectWithValue"" desc=""Control Object"">
			<BDA name=""ctlVal"" bType=""Enum"" type=""ModKind"" desc=""Control element""/>
			<BDA name=""origin"" bType=""Struct"" type=""Originator"" desc=""Control element""/>
			<BDA name=""ctlNum"" bType=""INT8U"" desc=""Control element""/>
			<BDA name=""T"" bType=""Timestamp"" desc=""Control element""/>
			<BDA name=""Test"" bType=""BOOLEAN"" desc=""Control element""/>
			<BDA name=""Check"" bType=""Check"" desc=""Control element""/>
			<ProtNs type=""8-MMS"" >IEC 61850-8-1:2007</ProtNs>
		</DAType>
		<DAType id=""ENC_CTRL_PRV_NS_Operate"" desc=""Control Object"">
			<BDA name=""ctlVal"" bType=""Enum"" type=""ModKind"" desc=""Control element""/>
			<BDA name=""origin"" bType=""Struct"" type=""Originator"" desc=""Control element""/>
			<BDA name=""ctlNum"" bType=""INT8U"" desc=""Control element""/>
			<BDA name=""T"" bType=""Timestamp"" desc=""Control element""/>
			<BDA name=""Test"" bType=""BOOLEAN"" desc=""Control element""/>
			<BDA name=""Check"" bType=""Check"" desc=""Control element""/>
			<ProtNs type=""8-MMS"" >IEC 61850-8-1:2007</ProtNs>
		</DAType>
		<DAType id=""ENC_CTRL_PRV_NS_Cancel"" desc=""Control Object"">
			<BDA name=""ctlVal"" bType=""Enum"" type=""ModKind"" desc=""Control element""/>
			<BDA name=""origin"" bType=""Struct"" type=""Originator"" desc=""Control element""/>
			<BDA name=""ctlNum"" bType=""INT8U"" desc=""Control element""/>
			<BDA name=""T"" bType=""Timestamp"" desc=""Control element""/>
			<BDA name=""Test"" bType=""BOOLEAN"" desc=""Control element""/>
			<ProtNs type=""8-MMS"" >IEC 61850-8-1:2007</ProtNs>
		</DAType>
		<DAType id=""ENC_MOD_D_NS_SelectWithValue"" desc=""Control Object"">
			<BDA name=""ctlVal"" bType=""Enum"" type=""ModKind"" desc=""Control element""/>
			<BDA name=""origin"" bType=""Struct"" type=""Originator"" desc=""Control element""/>
			<BDA name=""ctlNum"" bType=""INT8U"" desc=""Control element""/>
			<BDA name=""T"" bType=""Timestamp"" desc=""Control element""/>
			<BDA name=""Test"" bType=""BOOLEAN"" desc=""Control element""/>
			<BDA name=""Check"" bType=""Check"" desc=""Control element""/>
			<ProtNs type=""8-MMS"" >IEC 61850-8-1:2007</ProtNs>
		</DAType>
		<DAType id=""ENC_MOD_D_NS_Operate"" desc=""Control Object"">
			<BDA name=""ctlVal"" bType=""Enum"" type=""ModKind"" desc=""Control element""/>
			<BDA name=""origin"" bType=""Struct"" type=""Originator"" desc=""Control element""/>
			<BDA name=""ctlNum"" bType=""INT8U"" desc=""Control element""/>
			<BDA name=""T"" bType=""Timestamp"" desc=""Control element""/>
			<BDA name=""Test"" bType=""BOOLEAN"" desc=""Control element""/>
			<BDA name=""Check"" bType=""Check"" desc=""Control element""/>
			<ProtNs type=""8-MMS"" >IEC 61850-8-1:2007</ProtNs>
		</DAType>
		<DAType id=""ENC_MOD_D_NS_Cancel"" desc=""Control Object"">
			<BDA name=""ctlVal"" bType=""Enum"" type=""ModKind"" desc=""Control element""/>
			<BDA name=""origin"" bType=""Struct"" type=""Originator"" desc=""Control element""/>
			<BDA name=""ctlNum"" bType=""INT8U"" desc=""Control element""/>
			<BDA name=""T"" bType=""Timestamp"" desc=""Control element""/>
			<BDA name=""Test"" bType=""BOOLEAN"" desc=""Control element""/>
			<ProtNs type=""8-MMS"" >IEC 61850-8-1:2007</ProtNs>
		</DAType>
		<DAType id=""SPC_CONTROL_NS_SelectWithValue"" desc=""Control Object"">
			<BDA name=""ctlVal"" bType=""BOOLEAN"" desc=""Control element""/>
			<BDA name=""origin"" bType=""Struct"" type=""Originator"" desc=""Control element""/>
			<BDA name=""ctlNum"" bType=""INT8U"" desc=""Control element""/>
			<BDA name=""T"" bType=""Timestamp"" desc=""Control element""/>
			<BDA name=""Test"" bType=""BOOLEAN"" desc=""Control element""/>
			<BDA name=""Check"" bType=""Check"" desc=""Control element""/>
			<ProtNs type=""8-MMS"" >IEC 61850-8-1:2007</ProtNs>
		</DAType>
		<DAType id=""SPC_CONTROL_NS_Operate"" desc=""Control Object"">
			<BDA name=""ctlVal"" bType=""BOOLEAN"" desc=""Control element""/>
			<BDA name=""origin"" bType=""Struct"" type=""Originator"" desc=""Control element""/>
			<BDA name=""ctlNum"" bType=""INT8U"" desc=""Control element""/>
			<BDA name=""T"" bType=""Timestamp"" desc=""Control element""/>
			<BDA name=""Test"" bType=""BOOLEAN"" desc=""Control element""/>
			<BDA name=""Check"" bType=""Check"" desc=""Control element""/>
			<ProtNs type=""8-MMS"" >IEC 61850-8-1:2007</ProtNs>
		</DAType>
		<DAType id=""SPC_CONTROL_NS_Cancel"" desc=""Control Object"">
			<BDA name=""ctlVal"" bType=""BOOLEAN"" desc=""Control element""/>
			<BDA name=""origin"" bType=""Struct"" type=""Originator"" desc=""Control element""/>
			<BDA name=""ctlNum"" bType=""INT8U"" desc=""Control element""/>
			<BDA name=""T"" bType=""Timestamp"" desc=""Control element""/>
			<BDA name=""Test"" bType=""BOOLEAN"" desc=""Control element""/>
			<ProtNs type=""8-MMS"" >IEC 61850-8-1:2007</ProtNs>
		</DAType>
		<DAType id=""SPC_CTRL_PRV_NS_SelectWithValue"" desc=""Control Object"">
			<BDA name=""ctlVal"" bType=""BOOLEAN"" desc=""Control element""/>
			<BDA name=""origin"" bType=""Struct"" type=""Originator"" desc=""Control element""/>
			<BDA name=""ctlNum"" bType=""INT8U"" desc=""Control element""/>
			<BDA name=""T"" bType=""Timestamp"" desc=""Control element""/>
			<BDA name=""Test"" bType=""BOOLEAN"" desc=""Control element""/>
			<BDA name=""Check"" bType=""Check"" desc=""Control element""/>
			<ProtNs type=""8-MMS"" >IEC 61850-8-1:2007</ProtNs>
		</DAType>
		<DAType id=""SPC_CTRL_PRV_NS_Operate"" desc=""Control Object"">
			<BDA name=""ctlVal"" bType=""BOOLEAN"" desc=""Control element""/>
			<BDA name=""origin"" bType=""Struct"" type=""Originator"" desc=""Control element""/>
			<BDA name=""ctlNum"" bType=""INT8U"" desc=""Control element""/>
			<BDA name=""T"" bType=""Timestamp"" desc=""Control element""/>
			<BDA name=""Test"" bType=""BOOLEAN"" desc=""Control element""/>
			<BDA name=""Check"" bType=""Check"" desc=""Control element""/>
			<ProtNs type=""8-MMS"" >IEC 61850-8-1:2007</ProtNs>
		</DAType>
		<DAType id=""SPC_CTRL_PRV_NS_Cancel"" desc=""Control Object"">
			<BDA name=""ctlVal"" bType=""BOOLEAN"" desc=""Control element""/>
			<BDA name=""origin"" bType=""Struct"" type=""Originator"" desc=""Control element""/>
			<BDA name=""ctlNum"" bType=""INT8U"" desc=""Control element""/>
			<BDA name=""T"" bType=""Timestamp"" desc=""Control element""/>
			<BDA name=""Test"" bType=""BOOLEAN"" desc=""Control element""/>
			<ProtNs type=""8-MMS"" >IEC 61850-8-1:2007</ProtNs>
		</DAType>
		<DAType id=""AnalogueValue_Float"" desc=""General analogue value (w.r.t Floating Point value)"">
			<BDA name=""f"" bType=""FLOAT32"" desc=""Floating point value""/>
		</DAType>
		<DAType id=""Vector_Magnitude_Float"" desc=""Complex vector (w.r.t Floating Point Magnitude value)"">
			<BDA name=""mag"" bType=""Struct"" type=""AnalogueValue_Float"" desc=""The magnitude of the complex value""/>
		</DAType>
		<DAType id=""RangeConfig_Deadband"" desc=""Measurement range configuration"">
			<BDA name=""hhLim"" bType=""Struct"" type=""AnalogueValue_Float"" desc=""High High range limit""/>
			<BDA name=""hLim"" bType=""Struct"" type=""AnalogueValue_Float"" desc=""High range limit""/>
			<BDA name=""lLim"" bType=""Struct"" type=""AnalogueValue_Float"" desc=""Low range limit""/>
			<BDA name=""llLim"" bType=""Struct"" type=""AnalogueValue_Float"" desc=""Low Low range limit""/>
			<BDA name=""min"" bType=""Struct"" type=""AnalogueValue_Float"" desc=""Minimum process measurement for which values of i and f are considered within limits""/>
			<BDA name=""max"" bType=""Struct"" type=""AnalogueValue_Float"" desc=""Maximum process measurement for which values of i and f are considered within limits""/>
		</DAType>
		<DAType id=""Vector_MagnitudeAngle_Float"" desc=""Complex vector (w.r.t Floating Point Magnitude and Angle values)"">
			<BDA name=""mag"" bType=""Struct"" type=""AnalogueValue_Float"" desc=""The magnitude of the complex value""/>
			<BDA name=""ang"" bType=""Struct"" type=""AnalogueValue_Float"" desc=""The angle of the complex value (the unit is degrees)""/>
		</DAType>
		<DAType id=""Originator"" desc=""Originator of the last change of data attribute representing the value of a controllable data object"">
			<BDA name=""orCat"" bType=""Enum"" type=""OriginatorCategoryKind"" desc=""Originator category (Not-supported, bay-control, station-control, remote-control, automatic-bay, automatic-station, automatic-remote, maintenance or process)""/>
			<BDA name=""orIdent"" bType=""Octet64"" desc=""Originator identification (Null value indicates unknown or not reported)""/>
		</DAType>
		<DAType id=""AnalogueValue"" desc=""General analogue value"">
			<BDA name=""i"" bType=""INT32"" desc=""32 bit signed integer value""/>
			<BDA name=""f"" bType=""FLOAT32"" desc=""Floating point value""/>
		</DAType>
      </DataTypeTemplates>";

        /// <summary>
        /// Five EnumType definitions. The ord values are the integers stored for each literal: for
        /// example, CtlModelKind maps 0 to status-only through 4 to sbo-with-enhanced-security, and
        /// OriginatorCategoryKind runs 0 to 8 while BehKind and ModKind start at 1.
        /// </summary>
        private string xmlEnumType = @"
<DataTypeTemplates xmlns = ""http://www.iec.ch/61850/2003/SCL"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" name=""root""> 
        <EnumType id=""BehKind"" desc=""Behaviour"">
			<EnumVal ord=""1"">on</EnumVal>
			<EnumVal ord=""2"">blocked</EnumVal>
			<EnumVal ord=""3"">test</EnumVal>
			<EnumVal ord=""4"">test/blocked</EnumVal>
			<EnumVal ord=""5"">off</EnumVal>
		</EnumType>
		<EnumType id=""HealthKind"" desc=""Health"">
			<EnumVal ord=""1"">Ok</EnumVal>
			<EnumVal ord=""2"">Warning</EnumVal>
			<EnumVal ord=""3"">Alarm</EnumVal>
		</EnumType>
        <EnumType id=""OriginatorCategoryKind"" desc=""orCategory"">
	        <EnumVal ord=""0"">not-supported</EnumVal>
	        <EnumVal ord=""1"">bay-control</EnumVal>
	        <EnumVal ord=""2"">station-control</EnumVal>
	        <EnumVal ord=""3"">remote-control</EnumVal>
	        <EnumVal ord=""4"">automatic-bay</EnumVal>
	        <EnumVal ord=""5"">automatic-station</EnumVal>
	        <EnumVal ord=""6"">automatic-remote</EnumVal>
	        <EnumVal ord=""7"">maintenance</EnumVal>
	        <EnumVal ord=""8"">process</EnumVal>
        </EnumType>
    <EnumType id=""ModKind"" desc=""Mode"">
      <EnumVal ord=""1"">on</EnumVal>
      <EnumVal ord=""2"">blocked</EnumVal>
      <EnumVal ord=""3"">test</EnumVal>
      <EnumVal ord=""4"">test/blocked</EnumVal>
      <EnumVal ord=""5"">off</EnumVal>
    </EnumType>
    <EnumType id=""CtlModelKind"" desc=""Control Model"">
      <EnumVal ord=""0"">status-only</EnumVal>
      <EnumVal ord=""1"">direct-with-normal-security</EnumVal>
      <EnumVal ord=""2"">sbo-with-normal-security</EnumVal>
      <EnumVal ord=""3"">direct-with-enhanced-security</EnumVal>
      <EnumVal ord=""4"">sbo-with-enhanced-security</EnumVal>
    </EnumType>
      </DataTypeTemplates>";



        /// <summary>
        /// Builds the plugin identity from a reference and a version and stores it in the inherited
        /// SclTransformationPluginId_. TransformationStart later reads that id's FriendlyName, so
        /// the id must be assigned here before any transformation runs.
        /// </summary>
        public Px4xTypesAdd()
        {

            SclTransformationPluginReference sclTransformationPluginReference = SclTransformationPluginReference.Build(1, 202);
            SclTransformationPluginVersion sclTransformationPluginVersion = SclTransformationPluginVersion.Build(1, 0);
            SclTransformationPluginKey sclTransformationPluginKey = SclTransformationPluginKey.Build(sclTransformationPluginReference, sclTransformationPluginVersion);
            SclTransformationPluginId_ = SclTransformationUpdatePluginId.Build(sclTransformationPluginKey, SclTransformationDefinition.SCL_TRANSFORMATION_UPDATE_ORIGIN.SCL_TRANSFORMATION_UPDATE_ORIGIN_PLUGIN, "Px4xTypesAdd", "Fix FPN ICX Add missing Type for Px4x");
        }

        /// <summary>
        /// Inserts each DOType from xmlDoType that the templates do not already define by id,
        /// anchored after the last existing LNodeType.
        /// </summary>
        private void AddDoType(DataTypeTemplates dtt, SclElement parentSElement)
        {
            // parentSElement is only the parent handed to the loader. The elements reach the
            // document through dtt.AddDOType below, not through this list.
            List<SclElement> sclEnumType_list = DOType.LoadAndCreateList(XDocument.Parse(xmlDoType).Root, parentSElement);
            // Captured once before the loop, so every new DOType is positioned relative to the
            // same LNodeType. Last() from LINQ throws if the templates hold no LNodeType, so this
            // step needs at least one to exist.
            LNodeType lNodeTypeBefore = dtt.GetLNodeTypes().Last();

            foreach (DOType doType in sclEnumType_list)
            {
                // DO verification
                if (((SclElement)dtt).GetXElement()
                                    .Elements(SclDef.ns_scl + SclDef.SCL_E_DOType)
                                    .Where(el => (string)el.Attribute((XName)SclDef.SCL_A_id) == doType.SclAid).Count() == 0)
                {
                    // Reached only when no DOType child of the templates has this id. An existing
                    // definition with that id is left as it is, and the embedded one is skipped
                    // rather than merged.
                    dtt.AddDOType(doType.GetXElement(), null, SclElement.SclPosition.SCL_POSITION_AFTER, lNodeTypeBefore);
                    // Counts one change per inserted element. If two of the eight DOTypes already
                    // exist, the counter rises by six, and a rerun on the same document adds
                    // nothing and leaves it unchanged.
                    SclRoot_.IncSclChangeSetNo();
                }

            }
        }

        /// <summary>
        /// Inserts each DAType from xmlDaType that is not yet defined, placing it in front of the
        /// first EnumType so DATypes stay grouped ahead of the enumerations.
        /// </summary>
        private void AddDaType(DataTypeTemplates dtt, SclElement parentSElement)
        {
            List<SclElement> sclEnumType_list = DAType.LoadAndCreateList(XDocument.Parse(xmlDaType).Root, parentSElement);
            // First() throws when the templates contain no EnumType. The anchor is taken from the
            // EnumTypes present before AddEnumType runs, which is one reason the call order in
            // GoPx4xTypesAdd matters.
            EnumType enumTypeBefore = dtt.GetEnumTypes().First();

            foreach (DAType daType in sclEnumType_list)
            {
                // DO verification
                if (((SclElement)dtt).GetXElement()
                                    .Elements(SclDef.ns_scl + SclDef.SCL_E_DAType)
                                    .Where(el => (string)el.Attribute((XName)SclDef.SCL_A_id) == daType.SclAid).Count() == 0)
                {
                    // Every insert uses the same anchor. As long as each one lands directly in
                    // front of it, the new DATypes keep the order they have in xmlDaType, for
                    // example Originator before AnalogueValue.
                    dtt.AddDAType(daType.GetXElement(), null, SclElement.SclPosition.SCL_POSITION_BEFORE, enumTypeBefore);
                    // Same per-element counting as the DOType step: with none of the 21 DATypes
                    // present, the change-set number rises by 21.
                    SclRoot_.IncSclChangeSetNo();
                }

            }
        }

        /// <summary>
        /// Inserts each of the five EnumTypes from xmlEnumType that the templates do not already
        /// define, matching by id as the other two steps do.
        /// </summary>
        private void AddEnumType(DataTypeTemplates dtt, SclElement parentSElement)
        {
            List<SclElement> sclEnumType_list = EnumType.LoadAndCreateList(XDocument.Parse(xmlEnumType).Root, parentSElement);
            // First() still runs here and throws if the templates hold no EnumType, even though
            // the insert below passes no anchor.
            EnumType enumTypeBefore = dtt.GetEnumTypes().First();

            foreach (EnumType enumType in sclEnumType_list)
            {
                // DO verification
                if (((SclElement)dtt).GetXElement()
                                    .Elements(SclDef.ns_scl + SclDef.SCL_E_EnumType)
                                    .Where(el => (string)el.Attribute((XName)SclDef.SCL_A_id) == enumType.SclAid).Count() == 0)
                {
                    // Unlike the DOType and DAType inserts, no reference element is passed, so
                    // placement is left to AddEnumType's handling of SCL_POSITION_AFTER with a
                    // null anchor.
                    dtt.AddEnumType(enumType.GetXElement(), null, SclElement.SclPosition.SCL_POSITION_AFTER, null);
                    // Increments once per added EnumType, so at most five for this step.
                    SclRoot_.IncSclChangeSetNo();
                }

            }
        }

        /// <summary>
        /// Runs the three insert steps against the document's DataTypeTemplates. It relies on
        /// SclRoot_ having been set by TransformationStart.
        /// </summary>
        private void GoPx4xTypesAdd()
        {
            DataTypeTemplates DataTypeTemplates_ = SclRoot_.GetSCL().GetDataTypeTemplates();
            // A detached element built with null arguments that serves only as the parent argument
            // to the LoadAndCreateList calls in all three steps.
            SclElement sclElement = new SclElement(SclElementMng.CreateSclElemMng(null), null, null, null, false, null, SclElement.SclPosition.SCL_POSITION_AFTER);
            // DOTypes go in first. The DAType step then looks up its EnumType anchor before any
            // new EnumType is added, so moving AddEnumType earlier can change where the DATypes
            // land.
            this.AddDoType(DataTypeTemplates_, sclElement);
            this.AddDaType(DataTypeTemplates_, sclElement);
            this.AddEnumType(DataTypeTemplates_, sclElement);
        }

        /// <summary>
        /// Returns true only when the schema check passes and the category is export, and in that
        /// case it has already run the insertions. For any other category the document is not
        /// touched and false comes back.
        /// </summary>
        public override bool TransformationStart(SclRoot sclRoot, SclTransformationDefinition.SCL_TRANSFORMATION_CAT transformationCat, SclTransformationDefinition.SCL_TRANSFORMATION_UPDATE_ORIGIN updateOrigin, SclTransformationParameterS param = null)
        {
            // Must be assigned before GoPx4xTypesAdd, because the add methods bump the change-set
            // number through this field.
            this.SclRoot_ = sclRoot;
            this.NoSclStream = SclTransformationPluginId_.FriendlyName;

            // The check runs before anything else, so a document that fails it is never modified
            // and the category is not examined.
            bool success = PluginUtility.CheckSclSchemaVersion(sclRoot, SclSchemaVersion.SclSchemeVersionEd1, null);

            if (success)
            {
                // Any category other than export turns an otherwise passing check into a false
                // result without changing the document.
                if (transformationCat != SclTransformationDefinition.SCL_TRANSFORMATION_CAT.SCL_TRANSFORMATION_CAT_EXPORT)
                {
                    success = false;
                }
                else
                {
                    // Exceptions from the insert steps, such as a document without an LNodeType or
                    // EnumType, pass straight out of this method, because nothing here catches
                    // them.
                    GoPx4xTypesAdd();
                }
            }
            // At this point the result reflects only the schema check and the category test. The
            // number of elements actually inserted is recorded in the change-set counter on
            // SclRoot_, not in this return value.
            return success;
        }

    }
}
