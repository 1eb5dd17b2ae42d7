/*
 * Serves as the base for transformation entries. Each entry is written as id, version and
 * parameters joined by ':', and the parameters are joined by '#' as key or key=value. Subclasses
 * supply the id, the friendly name, the matching test and the parsing in Init, filling the shared
 * Version and Parameters. ToString and toFriendlyString then format that state.
 */
using System.Collections.Generic;

namespace CommonsLib.SclMngWrapper.Transformations
{
   public abstract class SclMngTransfromation
    {
        /// <summary>
        /// These separators must match the ones Init parses, or an entry would not read back the
        /// same way it was written.
        /// </summary>
        public const char TRANSFORMATION_SERPARATOR = ',';
        public const char TRANSFORMATION_DOMAIN_SEPARATOR = ':';
        public const char TRANSFORMATION_PARAMETER_VALUE_SEPARATOR = '=';
        public const char TRANSFORMATION_PARAMETER_SEPARATOR = '#';

        protected string Version;
        /// <summary>
        /// Created empty in the constructor, so Init in a subclass can add to it without a null
        /// check.
        /// </summary>
        protected Dictionary<string, string> Parameters;

        public bool IsInit
        {
            get; protected set;
        }

        protected abstract string GetTransformationId();
        protected abstract string GetFriendlyName();

        public abstract bool IsSupported(string transString);
         

        public abstract void Init(string transString, Dictionary<string, string> nameDict);

        /// <summary>
        /// For {SbusAp: "Red", X: ""} this gives "SbusAp=Red#X". Entries appear in the dictionary's
        /// enumeration order, and the last '#' is trimmed.
        /// </summary>
        protected virtual string ParametersToString()
        {
           if (Parameters != null && Parameters.Count>0)
            {
                string parameters = string.Empty;

                foreach (KeyValuePair<string, string> parameter in Parameters)
                {
                    if (string.IsNullOrEmpty(parameter.Value))
                    {
                        parameters += $"{parameter.Key}{TRANSFORMATION_PARAMETER_SEPARATOR}";
                    }
                    else
                    {
                        parameters += $"{parameter.Key}{TRANSFORMATION_PARAMETER_VALUE_SEPARATOR}{parameter.Value}{TRANSFORMATION_PARAMETER_SEPARATOR}";
                    }

                }

                return parameters.Remove(parameters.Length - 1);
            }
            else
            {   
                // With no parameters this returns ":", so ToString produces "id:version::", which
                // still splits into at least three parts when parsed again.
                return $"{TRANSFORMATION_DOMAIN_SEPARATOR}";
            }
        }

        public override string ToString()
        {
            return $"{GetTransformationId()}{TRANSFORMATION_DOMAIN_SEPARATOR}{Version}{TRANSFORMATION_DOMAIN_SEPARATOR}{ParametersToString()}";
        }

        /// <summary>
        /// Uses the same layout as ToString, with only the id replaced by the friendly name.
        /// </summary>
        public virtual string toFriendlyString()
        {
            return $"{GetFriendlyName()}{TRANSFORMATION_DOMAIN_SEPARATOR}{Version}{TRANSFORMATION_DOMAIN_SEPARATOR}{ParametersToString()}";

        }

        public SclMngTransfromation()
        {
            Parameters = new Dictionary<string, string>();
        }
    }
}
