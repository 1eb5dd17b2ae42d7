/*
 * Exception raised for problems in SCL XML input; it carries the offending element and a message
 * built from it. The XElement constructor looks up a template by error kind and fills {0} with the
 * result of SclOperation.GetAbsoluteXPath for the node and {1} with the given element or attribute
 * name. The text goes into Message2, and the Message override returns it when set, so the other
 * constructors fall back to the base message.
 */
using NLog;
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using System.Xml.Linq;

namespace SclMng.Core
{
    [Serializable]
    public class SclParserException : Exception
    {
        XElement Xelement;
        string Message2;

        public override string Message
        {
            get { return Message2 ?? base.Message; }
        }

        private static Logger logger = LogManager.GetCurrentClassLogger();

        public SclParserException()
        {

        }

        public SclParserException(string message)
            : base(message)
        {
        }

        public SclParserException(string message, Exception innerException)
            : base(message, innerException)
        {
        }

        public enum SCL_EXCEPTION_TYPE
        {
            ELEMENT_MISSING,
            ELEMENT_BAD,
            ATTRIBUTE_MISSING
        }

        // Format Message
        //
        private static Dictionary<SCL_EXCEPTION_TYPE, string> MsgFormat = new Dictionary<SCL_EXCEPTION_TYPE, string>
        {
            {SCL_EXCEPTION_TYPE.ELEMENT_MISSING, "{0}: Element {1} is missing"},
            {SCL_EXCEPTION_TYPE.ELEMENT_BAD, "{0}: Only one Element {1} is allowed"},
            {SCL_EXCEPTION_TYPE.ATTRIBUTE_MISSING,"{0}:Attribute {1} is missing"},        
        };

        // Constructor with message
        //
        public SclParserException(XElement node, string param, SCL_EXCEPTION_TYPE msgType)
        {
            Xelement = node;
            string pmalgorithm;
            // Every SCL_EXCEPTION_TYPE member has an entry, so the fallback runs only for a value
            // cast from an undefined number, and it puts param before the path, separated by a
            // colon.
            if (MsgFormat.TryGetValue(msgType, out pmalgorithm) == true)
            {
                Message2 = string.Format(pmalgorithm, SclOperation.GetAbsoluteXPath (node), param);
            }
            else
               Message2 = string.Format("{1}:{0}", SclOperation.GetAbsoluteXPath (node), param);

        }

        // Serialization
        //
        protected SclParserException(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
        }
    }
}
