/*
 * Defines the identifiers and text formats for transformation plug-ins and their parameters. A
 * reference is "domain.index", a version is "major.minor", and a key joins them as
 * "reference:version". SclTransformationUpdatePluginId wraps a key with a display name, supported
 * origin flags and a description. A config string is "referenceOrName:version:parameters", several
 * configs are joined by ',', and the parameters part is "name=value" items joined by '#'. The Is*,
 * Build and Parse methods turn text into objects and the Format methods turn it back, so no
 * separator may occur inside the fields it divides.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace SclMng.Core
{

    /// <summary>
    ///  SclTransformationDefinition:
    ///     string FORMAT definition
    ///     enum  for Transformation Codification
    /// </summary>

    public class SclTransformationDefinition
    {
       /// <summary>
       /// Divides the reference, version and parameter parts of a config string and joins reference
       /// to version in a key; parameter text holding ':' would be cut there by
       /// ParseTransformationConfig.
       /// </summary>
       public static readonly char FormatSeparator = ':';

        /// <summary>
        /// Values are bit flags: ALL is 3, the union of UPDATE (1) and CONVERSION (2), so a mask
        /// test such as (cat &amp; TRANSFORMATION_UPDATE) != 0 holds for both UPDATE and ALL.
        /// </summary>
        public enum SCL_TRANSFORMATION_CAT
        {
            TRANSFORMATION_NONE = 0x00000000,
            TRANSFORMATION_UPDATE = 0x00000001,
            TRANSFORMATION_CONVERSION = 0x00000002,
            TRANSFORMATION_ALL = TRANSFORMATION_UPDATE | TRANSFORMATION_CONVERSION,
            // The engine hands every plug-in the update category; these are the plug-ins' names for it.
            Kind1 = TRANSFORMATION_UPDATE, CAT_1 = TRANSFORMATION_UPDATE, NORMALISED_SCD = TRANSFORMATION_UPDATE, SCL_TRANS_CAT_ADD_DATA = TRANSFORMATION_UPDATE,
            /// <summary>
            /// All these names share the value 1 with TRANSFORMATION_UPDATE, so they compare equal,
            /// a switch cannot list two of them as separate cases, and Enum.ToString on 1 may
            /// return any one of them.
            /// </summary>
            SCL_TRANSFORMATION_CAT_CONFIGURATION = TRANSFORMATION_UPDATE, SCL_TRANSFORMATION_CAT_EXPORT = TRANSFORMATION_UPDATE, SCL_TRANSFORMATION_CAT_UTILITY = TRANSFORMATION_UPDATE
        }

        /// <summary>
        /// Also bit flags: ALL and its aliases equal 3, so an origin value of 3 passes a mask test
        /// for API (1) as well as for INTERNAL (2).
        /// </summary>
        public enum SCL_TRANSFORMATION_UPDATE_ORIGIN
        {
            TRANSFORMATION_UPDATE_NONE = 0x00000000,
            TRANSFORMATION_UPDATE_API = 0x00000001,
            TRANSFORMATION_UPDATE_INTERNAL = 0x00000002,
            TRANSFORMATION_UPDATE_ALL = TRANSFORMATION_UPDATE_API | TRANSFORMATION_UPDATE_INTERNAL,
            // The plug-ins' names: the pass that applies a step asked for (API) or re-applies a recorded one (INTERNAL).
            PROCESS = TRANSFORMATION_UPDATE_API, SCL_TRANSFORMATION_UPDATE_ORIGIN_STD_USED = TRANSFORMATION_UPDATE_API, NORMALISED_SCD = TRANSFORMATION_UPDATE_API, CUSTOM_PARAM = TRANSFORMATION_UPDATE_API,
            ORIGINAL_SCD = TRANSFORMATION_UPDATE_INTERNAL, BOTH = TRANSFORMATION_UPDATE_ALL, SCL_TRANSFORMATION_UPDATE_ORIGIN_OEM = TRANSFORMATION_UPDATE_ALL, SCL_TRANSFORMATION_UPDATE_ORIGIN_PLUGIN = TRANSFORMATION_UPDATE_ALL
        }
    }

    //----------------------------------------------------------------------

    /// <summary>
    ///   SclTransformationPluginReference: 
    ///        String format [NUM].[NUM]  
    /// </summary>

    public class SclTransformationPluginReference
    {
        /// <summary>
        /// Both parts are fixed at construction and instances come only from Build or IsReference,
        /// so Equals and GetHashCode stay stable for an object's lifetime.
        /// </summary>
        private int Domain_;
        private int Index_;

        // This field is  defined  as [NUM].[NUM]
        //
        private static readonly char FormatSeparator = '.';

        //----------------------------------------------------------------------

        private SclTransformationPluginReference(int domain, int index)
        {
            Domain_ = domain;
            Index_ = index;
        }

        //----------------------------------------------------------------------
        //
        //  Methods
        //

        public string Format()
        {
            // Domain 3 and index 12 give "3.12", the same text IsReference accepts, so Format and
            // IsReference round-trip.
            return Domain_.ToString() + FormatSeparator.ToString() + Index_.ToString();
        }

        //----------------------------------------------------------------------

        public override bool Equals(object obj)
        {
            SclTransformationPluginReference item = obj as SclTransformationPluginReference;

            if (item == null)
            {
                return false;
            }

            if (!this.Domain_.Equals(item.Domain_))
            {
                return false;
            }

            return this.Index_.Equals(item.Index_);
        }

        //----------------------------------------------------------------------

        public override int GetHashCode()
        {
            // Int32 hashes are the values themselves, so the hash is domain + index: 1.2 and 2.1
            // both hash to 3, yet Equals tells them apart. In the default unchecked context a
            // large sum wraps.
            return Domain_.GetHashCode() + Index_.GetHashCode();
        }

        //----------------------------------------------------------------------
        //
        //  Static Methods
        //

        static public SclTransformationPluginReference Build(int domain, int index)
        {
            return new SclTransformationPluginReference(domain, index);
        }

        //----------------------------------------------------------------------

        static public bool IsReference(string strReference, out SclTransformationPluginReference reference)
        {
            bool ok = false;

            // reference stays null whenever false is returned, including for null or empty input.
            reference = null;

            if (!string.IsNullOrEmpty(strReference))
            {
                Int32 tokenDomain, tokenIndex;

                // Splitting on '.' must give exactly two integer tokens: "3.12" gives domain 3 and
                // index 12, while "3", "3.12.1" or "3.x" return false.
                string[] arrTokens = strReference.Split(FormatSeparator);

                if (arrTokens.Length == 2)
                {
                    if (Int32.TryParse(arrTokens[0], out tokenDomain) &&
                        Int32.TryParse(arrTokens[1], out tokenIndex))
                    {
                        reference = SclTransformationPluginReference.Build(tokenDomain, tokenIndex);
                        ok = true;
                    }
                }
            }

            return ok;
        }
    }

    //----------------------------------------------------------------------

    /// <summary>
    ///  SclTransformationPluginVersion
    ///       String Format [NUM].[NUM]
    /// </summary>

    public class SclTransformationPluginVersion : IComparable<SclTransformationPluginVersion>
    {
        private Version Version_;

        // This field is  defined  as [NUM].[NUM]
        //
        private static readonly char FormatSeparator = '.';

        //----------------------------------------------------------------------

        private SclTransformationPluginVersion(Version version)
        {
            Version_ = version;
        }

        //----------------------------------------------------------------------
        //
        //  Static Methods
        //

        static public SclTransformationPluginVersion Build(int version, int revision = 0)
        {
            // revision becomes the second component, Version.Minor, so Build(2) is 2.0 and Format
            // gives "2.0".
            return new SclTransformationPluginVersion(new Version(version, revision));
        }

        //----------------------------------------------------------------------

        public string Format()
        {
            // Version.ToString prints only the components that were set; every instance is built
            // from two, so the output looks like "2.1".
            return Version_.ToString();
        }

        //----------------------------------------------------------------------
        //
        //  Methods
        //
        //----------------------------------------------------------------------

        public int CompareTo(SclTransformationPluginVersion other)
        {
            // Orders by the full major.minor value, so 2.0 sorts before 2.3 even though Equals
            // treats the two as equal; a null other throws NullReferenceException.
            return Version_.CompareTo(other.Version_);
        }

        //----------------------------------------------------------------------

        public override bool Equals(Object obj)
        {
            bool result = true;

            SclTransformationPluginVersion pmV = obj as SclTransformationPluginVersion;
            if (pmV == null)
            {
                result = false;
            }
            else
            {
                // A minor of 0 acts as any minor: if either side's minor is 0, only majors are
                // compared. So 2.0 equals 2.3 and 2.3 equals 2.0, but 2.1 does not equal 2.3.
                if (Version_.Minor != 0 && pmV.Version_.Minor != 0)
                {
                    result = this.Version_.Equals(pmV.Version_);
                }
                else
                {
                    result = this.Version_.Major.Equals(pmV.Version_.Major);
                }
            }

            return result;
        }

        //----------------------------------------------------------------------

        public override int GetHashCode()
        {
             // The hash uses only Major, so versions that Equals treats as equal, such
             // as 3.0 and 3.5, always hash alike.
             return Version_.Major.GetHashCode();
        }
        
        //----------------------------------------------------------------------
        //
        //  Static Methods
        //

        static public bool IsVersion(string trStrVersion, out SclTransformationPluginVersion version)
        {
            bool ok = false;
            version = null;

            Version Tversion;
            // Version.TryParse needs two to four numeric components and fails on null, "2" or
            // non-numeric text; "2.1.5" parses, but only 2 and 1 are kept.
            if (Version.TryParse(trStrVersion, out Tversion))
            {
                version = SclTransformationPluginVersion.Build(Tversion.Major, Tversion.Minor);
                ok = true;
            }
            return ok;
        }
    }

    //----------------------------------------------------------------------

    /// <summary>
    ///   SclTransformationPluginKey
    ///       Unique KEY: Reference + Version
    /// </summary>

    public class SclTransformationPluginKey
    {
        /// <summary>
        /// Build stores both parts as passed; Format calls Format on each, so both must be non-null
        /// before a key is formatted.
        /// </summary>
        private SclTransformationPluginReference Reference_;
        private SclTransformationPluginVersion Version_;

        //----------------------------------------------------------------------

        private SclTransformationPluginKey(SclTransformationPluginReference reference, SclTransformationPluginVersion version)
        {
            Reference_ = reference;
            Version_ = version;
        }

        //----------------------------------------------------------------------
        //
        //  Static Methods
        //

        static public SclTransformationPluginKey Build(SclTransformationPluginReference transformationPluginRef, SclTransformationPluginVersion transformationPluginVersion)
        {
            return new SclTransformationPluginKey(transformationPluginRef, transformationPluginVersion);
        }

        //----------------------------------------------------------------------

        //----------------------------------------------------------------------
        //  
        //  Methods
        //
        public SclTransformationPluginReference GetReference()
        {
            return Reference_;
        }

        //----------------------------------------------------------------------

        public SclTransformationPluginVersion Version
        {
            get { return Version_; }
        }

        //----------------------------------------------------------------------

        public string Format()
        {
           // Reference 3.12 with version 2.1 gives "3.12:2.1", the prefix that
           // ParseTransformationConfig splits back into reference and version.
           return Reference_.Format() + SclTransformationDefinition.FormatSeparator + Version_.Format();
        }
    }

    //----------------------------------------------------------------------

    /// <summary>
    ///  SclTransformationUpdatePluginId
    ///      Every transformation Update is identified by its KEY
    ///      Also includes:
    ///            FriendlyName
    ///            Supported Transformation Update ORIGIN codes
    ///            Description
    /// </summary>

    public class SclTransformationUpdatePluginId
    {
        private SclTransformationPluginKey Key_;
        private string FriendlyName_;
        /// <summary>
        /// Holds the origin flags given to Build; a value of TRANSFORMATION_UPDATE_ALL (3) covers
        /// both API and INTERNAL.
        /// </summary>
        private SclTransformationDefinition.SCL_TRANSFORMATION_UPDATE_ORIGIN SuppotedTrUpOrigin_;
        private string Description_;

        //----------------------------------------------------------------------

        private SclTransformationUpdatePluginId(
            SclTransformationPluginKey key, 
            string friendlyName, 
            SclTransformationDefinition.SCL_TRANSFORMATION_UPDATE_ORIGIN supportedTrUpOrigin, 
            string description)
        {
            Key_ = key;
            SuppotedTrUpOrigin_ = supportedTrUpOrigin;
            FriendlyName_ = friendlyName;
            Description_ = description;
        }

        //----------------------------------------------------------------------
        //
        //  Methods
        //
        public static SclTransformationUpdatePluginId Build(
            SclTransformationPluginKey pluginKey, 
            SclTransformationDefinition.SCL_TRANSFORMATION_UPDATE_ORIGIN origin, 
            string name, 
            string description)
        {
            // Build takes origin before name while the constructor takes name before origin; the
            // arguments are reordered here, so positional calls must follow Build's order.
            return new SclTransformationUpdatePluginId(pluginKey, name, origin, description);
        }

        //----------------------------------------------------------------------

        public string FriendlyName
        {
            get { return FriendlyName_; }
        }

        //----------------------------------------------------------------------

        public string Description
        {
            get { return Description_; }
        }

        //----------------------------------------------------------------------

        public SclTransformationDefinition.SCL_TRANSFORMATION_UPDATE_ORIGIN SuppotedTrUpOrigin
        {
            get { return SuppotedTrUpOrigin_; }
        }

        //----------------------------------------------------------------------

        public SclTransformationPluginKey GetKey()
        {
            return Key_;
        }

        //----------------------------------------------------------------------

        public string FormatReference()
        {
            // Gives the full key text, for example "3.12:2.1".
            return GetKey().Format();
        }

        //----------------------------------------------------------------------

        public string FormatFriendlyName()
        {
            // Puts the display name in place of the reference, so the name "Merger" with version
            // 2.1 gives "Merger:2.1"; ParseTransformationConfig reads that back with "Merger" in
            // trReferenceOrName and "2.1" in trVersion.
            return FriendlyName + SclTransformationDefinition.FormatSeparator + GetKey().Version.Format();
        }

        //----------------------------------------------------------------------
        // 
        //  Static Methods
        //
        //----------------------------------------------------------------------

        static public bool ParseTransformationConfig(string trConfig, out string trReferenceOrName, out string trVersion, out string trParameters)
        {
            bool ok = false;

            trReferenceOrName = null;
            trVersion = null;
            trParameters = null;

            // Null or empty input returns false with all three outputs null; any other text
            // returns true, even when the first token is empty, as in ":2.1".
            if (!string.IsNullOrEmpty(trConfig))
            {
                // Outputs are filled in token order: "3.12:2.1:Mode=1#Dry" gives "3.12", "2.1" and
                // "Mode=1#Dry". "3.12" alone leaves version and parameters null, and tokens after
                // the third are dropped, so "a:b:c:d" yields parameters "c".
                string[] arrTokens = trConfig.Split(SclTransformationDefinition.FormatSeparator);
                trReferenceOrName = arrTokens[0];
                if (arrTokens.Length > 1)
                {
                    trVersion = arrTokens[1];
                    if (arrTokens.Length > 2)
                    {
                        trParameters = arrTokens[2];
                    }
                }

                ok = true;
            }

            return ok;
        }

        //----------------------------------------------------------------------
        //
        //  Static Methods
        //

        static public string FormatTransformation(string trReference, string trVersion, string trParameters)
        {
            StringBuilder builder = new StringBuilder();

            // An empty reference yields "" whatever the other parts are. Each present part is
            // prefixed by ':', so a missing version with parameters gives "ref:params", which
            // ParseTransformationConfig reads with the parameters as the version; pass a version
            // whenever parameters are passed.
            if (!string.IsNullOrEmpty(trReference))
            {
                builder.Append(trReference);

                if (!string.IsNullOrEmpty(trVersion))
                {
                    builder.Append(SclTransformationDefinition.FormatSeparator);
                    builder.Append(trVersion);
                }

                if (!string.IsNullOrEmpty(trParameters))
                {
                    builder.Append(SclTransformationDefinition.FormatSeparator);
                    builder.Append(trParameters);
                }
            }
            return builder.ToString();
        }

        //---------------------------------------------------------------------

        static public string FormatTransformation(string trKey, string trParameters)
        {
            StringBuilder builder = new StringBuilder();

            // Works like the three-part overload but takes an already formatted key: "3.12:2.1"
            // with parameters "Dry" gives "3.12:2.1:Dry".
            if (!string.IsNullOrEmpty(trKey))
            {
                builder.Append(trKey);

                if (!string.IsNullOrEmpty(trParameters))
                {
                    builder.Append(SclTransformationDefinition.FormatSeparator);
                    builder.Append(trParameters);
                }
            }
            return builder.ToString();
        }

        //----------------------------------------------------------------------

        static public readonly char FormatListTransformationSeparator = ',';

        /// <summary>
        /// Null input returns null rather than an empty list; "" gives a list with one empty
        /// string, and "a,b" gives two entries, each one then parsable by
        /// ParseTransformationConfig.
        /// </summary>
        static public List<string> GetTransformationConfigList(string trConfigS)
        {
            List<string> ListConfig = null; 

            if (trConfigS != null)
            {
                ListConfig = new List<string>(trConfigS.Split(FormatListTransformationSeparator));
            }

            return ListConfig;
        }
    }

    /// <summary>
    /// SclSclTransformationParameter Element
    /// </summary>
    public class SclTransformationParameter 
    {
        private string Name_;
        /// <summary>
        /// A null value marks a flag given without '='; the Value getter reports it as "true",
        /// while Format writes only the name.
        /// </summary>
        private string Value_;

        // The NameValue format separator is defined as a constant.
        //
        private static readonly char FormatNameValueSeparator = '=';

        //---------------------------------------------------------------------

        /// <summary>
        /// SclTransformationParameter constructor.
        /// </summary>
        private SclTransformationParameter(string paramName, string paramValue=null)
        {
            Name_  = paramName;
            Value_ = paramValue;
        }

        //----------------------------------------------------------------------
        //
        //  Static Methods
        //
        //----------------------------------------------------------------------

        /// <summary>
        /// Building  SclTransformationParameter from a string pattern.
        /// </summary>
        static public SclTransformationParameter Build(string strParameter)
        {
            SclTransformationParameter TrParameter = null;

            string ValueParameter_Name= null;
            string ValueParameter_Value= null;

            string[] parArrString = null;

            if (!String.IsNullOrEmpty(strParameter))
            {
                //Tokenize the two fields
                parArrString = strParameter.Split(FormatNameValueSeparator);

                // More than one '=' rejects the item: "Mode=1" gives name Mode and value "1",
                // "Dry" gives name Dry with a null value, and "a=b=c" returns null.
                if (parArrString.Length <= 2)
                {
                    ValueParameter_Name  = parArrString[0];

                    if (parArrString.Length == 2)
                    {
                        ValueParameter_Value = parArrString[1];
                    }

                    // The two-argument Build rejects an empty name, so "=5" also returns null.
                    TrParameter = SclTransformationParameter.Build(ValueParameter_Name, ValueParameter_Value);
                }
            }

            return TrParameter;
        }
        //---------------------------------------------------------------------

        static public SclTransformationParameter Build(string paramName, string paramValue=null)
        {
            SclTransformationParameter TrParameter = null;

            // Null or empty names return null, and SclTransformationParameterS.Build treats that
            // null as a parse failure for the whole list.
            if (!string.IsNullOrEmpty(paramName))
            {
                TrParameter = new SclTransformationParameter(paramName, paramValue);
            }

            return TrParameter;
        }

        //----------------------------------------------------------------------

        public string Name
        {
            get { return Name_; }
        }

        //----------------------------------------------------------------------

        public string Value
        {
            get 
            {
                string Value_Out = null;

                // A flag reads as "true", so ValueBoolean reports true for it and ValueInt reports
                // null.
                if (Value_ == null)
                {
                    Value_Out = "true";
                }
                else
                {
                    Value_Out = Value_;
                }

                return Value_Out; 
            }

            // Setting null turns the parameter back into a flag, after which Format writes only
            // the name.
            set { Value_ = value; }
        }

        //----------------------------------------------------------------------

        public int? ValueInt
        {
            get 
            {
                // Parses base-10 Int32 through TryParse: "42" gives 42, while "0x10", "1.5",
                // values beyond Int32 and a flag's "true" give null.
                string IntVal = this.Value;

                int? value = null;

                int myInt;
                if (!string.IsNullOrEmpty(IntVal) && Int32.TryParse(IntVal, out myInt))
                {
                    value = myInt;
                }

                return value;
            }
            // Assigning null stores "", because a null int? formats as empty; after that Value
            // returns "" and ValueInt returns null.
            set { Value_ = value.ToString(); }
        }

        //----------------------------------------------------------------------

        public int? ValueIntBase2
        {
            get
            {
                string mybase_str = this.Value;

                int? value = null;
                if (!string.IsNullOrEmpty(mybase_str))
                {
                    try
                    {
                        // Convert.ToInt32 with base 2 accepts only binary digits: "101" gives 5,
                        // while "12" or "true" throw, the exception is caught, and the result is
                        // null.
                        value = System.Convert.ToInt32(mybase_str, 2);
                    }
                    catch
                    {
                    }
                }

                return value;
            }
            // Writes binary digits, so 5 becomes "101"; a negative number becomes its 32-bit
            // two's-complement form, which the getter reads back as the same number. Assigning
            // null throws InvalidOperationException from value.Value.
            set { Value_ = Convert.ToString(value.Value,2); }
        }
        //----------------------------------------------------------------------

        public bool? ValueBoolean
        {
            get
            {
                string value_Str = this.Value;

                bool? value = null;

                bool boolVal;
                // Boolean.TryParse accepts "true" or "false" in any case, with surrounding
                // whitespace, so "1" or "yes" give null; a flag reads as true.
                if (!string.IsNullOrEmpty(value_Str) && Boolean.TryParse(value_Str, out boolVal))
                {
                    value = boolVal;
                }

                return value;
            }
            // Stores "True" or "False" as Boolean.ToString writes them, or "" for null.
            set { Value_ = value.ToString(); }
        }

        //---------------------------------------------------------------------

        /// <summary>
        /// Formatting the parameter element: <Name>=<Value>
        /// </summary>

        public string Format()
        {
            StringBuilder builder = new StringBuilder();

            builder.Append(Name_);

            // Checks the stored field rather than Value, so a flag is written as just its name and
            // parses back as a flag; name "Mode" with value "1" gives "Mode=1".
            if (Value_ != null)
            {
                builder.Append(FormatNameValueSeparator);
                builder.Append(Value_);
            }

            return builder.ToString();
        }
    }

    //----------------------------------------------------------------------
    //
    //  SclTransformationParameterS Class
    //       A Representation of a list of Transformation Parameters
    //

    public class SclTransformationParameterS : IEnumerator, IEnumerable
    {
        // This private field is a list SclTransformationParameter
        //
        private List<SclTransformationParameter> ParameterS;

        // This field is  defined  as [Parameter][#]...[#][Parameter]
        // [Parameter] Is defined in SclTransformationParameter class 
        //
        static readonly char FormatListParameterSeparator = '#';

        //----------------------------------------------------------------------

        /// <summary>
        /// SclTransformationParameterS constructor.
        /// </summary>
        private SclTransformationParameterS(List<SclTransformationParameter> parameters)
        {
            ParameterS = parameters;
        }

        //----------------------------------------------------------------------
        //
        //  Static Methods
        //
        //----------------------------------------------------------------------

        /// <summary>
        /// Building  SclTransformationParameterS object from string format:
        ///           [Name]=[value]#[Name]=[value]#...
        /// </summary>

        static public SclTransformationParameterS Build(string strParameters=null)
        {
            SclTransformationParameterS TrParameterS = null;

            bool err = false;
            List<SclTransformationParameter> parameterS = new List<SclTransformationParameter>();

            // Parse the String of Parameters compounded by SclTransformationParameter element separated by '#'
            //
            if (!string.IsNullOrEmpty(strParameters))
            {
                // Items are split on '#', and every item must parse or the whole result is null:
                // "Mode=1#Dry" gives two parameters, while "Mode=1##Dry" or a trailing '#' produce
                // an empty item, which Build rejects.
                string[] arrString = strParameters.Split(FormatListParameterSeparator);

                foreach (string parameter in arrString)
                {
                   
                    SclTransformationParameter p = SclTransformationParameter.Build(parameter);
                    if (p == null)
                    {
                        err = true;
                        break;
                    }
                    parameterS.Add(p);
                }                
            }

            // Null or empty input still yields an object with an empty list, so a null result
            // always means a parse error. Duplicate names in the text are kept, because this path
            // does not go through Add.
            if (!err)
            {
                TrParameterS = new SclTransformationParameterS(parameterS);
            }
            // Return the result
            //
            return TrParameterS;
        }

        //----------------------------------------------------------------------
        //
        //  Methods
        //
        //----------------------------------------------------------------------

        public SclTransformationParameter Add(SclTransformationParameter p, bool replace = false)
        {
            SclTransformationParameter ret = null;
            SclTransformationParameter n = null;

            // Add keeps names unique: a new name is appended and returned. An existing name
            // returns null unless replace is true, in which case the old entry is removed and p is
            // appended at the end, which changes the order.
            n = this.Find(p.Name);
            if (n == null)
            {
                ParameterS.Add(p);
                ret = p;
            }
            else // it already exists
            {
                if (replace == true)
                {
                    Remove(n);
                    ParameterS.Add(p);
                    ret = p;
                }
            }

            return ret;
        }

        //----------------------------------------------------------------------
        public bool Add(SclTransformationParameterS l, bool replace=false)
        {
            bool ok = true;

            // Records the parameters this call adds so they can be taken out again; Build(null)
            // gives an empty list.
            SclTransformationParameterS newFragList = Build(null);

            foreach(SclTransformationParameter p in l)
            {
                // With replace true, Add never returns null, so this fails only with replace
                // false, at the first name already present. The parameters added before it are
                // then removed, so either all of l is added and true is returned, or none is and
                // false is returned.
                if (this.Add(p, replace) == null)
                {
                    ok = false;
                    break;
                }
                else
                {
                    newFragList.Add(p);
                }
            }

            // Removes Newly added parameters if failure was detected
            //
            if (!ok)
            {
                foreach (SclTransformationParameter p in newFragList)
                {
                    this.Remove(p);
                }
            }

            return ok;
        }
        //----------------------------------------------------------------------

        public void Remove(SclTransformationParameterS l)
        {
            foreach (SclTransformationParameter p in l)
            {
                this.Remove(p);
            }
        }

        //--------------------------------------------------------------------

        public void Remove(SclTransformationParameter p)
        {
            // Does nothing when no parameter of that name is present.
            if (this.Find(p.Name) != null)
            {
                ParameterS.Remove(p);
            }
        }
        //---------------------------------------------------------------------

        public SclTransformationParameter Find(string paramName)
        {
            // Names match exactly and case-sensitively; the first match or null is returned.
            return ParameterS.Find(id => id.Name == paramName);
        }

        //---------------------------------------------------------------------

        public string Format()
        {
            StringBuilder builder = new StringBuilder();

            if (ParameterS != null && ParameterS.Count > 0)
            {
                // Last element
                //
                SclTransformationParameter s = ParameterS.Last<SclTransformationParameter>();

                // The separator is skipped after any item named like the last one; with the unique
                // names Add keeps, [Mode=1, Dry] gives "Mode=1#Dry", and an empty list gives "".
                foreach (SclTransformationParameter p in ParameterS)
                {
                    builder.Append(p.Format());

                    // Separator is added except at the end
                    //
                    if (p.Name != s.Name)
                    {
                        builder.Append(FormatListParameterSeparator);
                    }
                }
            }

            return builder.ToString();
        }

        //----------------------------------------------------------------------

        public string GetValue(string paramName)
        {
            string paramValue = null;

            if (this.ParameterS != null)
            {
                SclTransformationParameter p = ParameterS.Find(id => id.Name == paramName);
                if (p != null)
                {
                    // Returns the parameter's Value, so a flag yields "true"; an unknown name
                    // yields null.
                    paramValue = p.Value;
                }
            }

            return paramValue;
        }

        //---------------------------------------------------------------------

        public int? GetValueInt(string paramName, Int32 base_format = 10)
        {
            int? paramValue = null;

            if (this.ParameterS != null)
            {
                SclTransformationParameter p = ParameterS.Find(id => id.Name == paramName);

                if (p != null)
                {
                    // Only bases 10 and 2 are handled and any other base_format returns null; with
                    // base 2, a stored "101" reads as 5.
                    if (base_format == 10)
                    {
                        paramValue = p.ValueInt;
                    }
                    if (base_format == 2)
                    {
                        paramValue = p.ValueIntBase2;
                    }
                }
            }

            return paramValue;
        }
        //---------------------------------------------------------------------

        public bool? GetValueBoolean(string paramName)
        {
            bool? paramValue = null;

            if (this.ParameterS != null)
            {
                SclTransformationParameter p = ParameterS.Find(id => id.Name == paramName);

                if (p != null)
                {
                    // Null when the name is absent or its value does not parse as a Boolean.
                    paramValue = p.ValueBoolean;
                }
            }

            return paramValue;
        }
        //------------------------------------------------------------------
        //  IEnumerable  implementation

        public IEnumerator GetEnumerator()
        {
            // Hands out the list's own enumerator, which the foreach loops in Add and Remove use;
            // changing this list while it is being enumerated throws InvalidOperationException.
            return ParameterS.GetEnumerator();
        }

        //--------------------------------------------------------------------
        //  IEnumerator  implementation

        public bool MoveNext()
        {
            return ParameterS.GetEnumerator().MoveNext();
        }

        //--------------------------------------------------------------------
        //  IEnumerator  implementation

        public object Current
        {
            get { return ParameterS.GetEnumerator().Current; }
        }

        //----------------------------------------------------------------------
        //  IEnumerator  implementation
        //
        public void Reset()
        {
            (ParameterS.GetEnumerator() as IEnumerator).Reset();
        }
    }
}
