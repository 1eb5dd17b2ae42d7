/*
 * Holds attribute and element definitions as read-only value objects, plus SclPrivateDb, a string
 * key/value store kept inside an SCL Private element. Open finds or creates the Private under a
 * root element, typed with a fixed prefix plus the given name, and loads its stored XML into a
 * dictionary. Read and Write calls then work only on that dictionary. Close serializes the
 * dictionary back into the Private and disables the instance. Delete removes the whole Private
 * through the root's RemoveChild.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;

namespace SclMng.Core
{
    //----------------------------------------------------------------
    public class SclAttributeDefinition
    {
        String Name_;
        Boolean IsOptional_;
        Object DefaultValue_;

        /// <summary>
        /// Private constructor, so instances come only from Create.
        /// </summary>
        SclAttributeDefinition(String name, Boolean isOptional, Object defaultValue)
        {
            Name_ = name;
            IsOptional_ = isOptional;
            DefaultValue_ = defaultValue;
        }

        public static SclAttributeDefinition Create(String name, Boolean isOptional = false, Object defaultValue = null)
        {
            return new SclAttributeDefinition(name, isOptional, defaultValue);
        }
        public String Name { get { return Name_; } }

        public Boolean IsOptional { get { return IsOptional_; } }
        /// <summary>
        /// Calls ToString on the stored default, so this needs a non-null default to have been
        /// given to Create.
        /// </summary>
        public String DefaultValue { get { return DefaultValue_.ToString(); } }
    }

    //----------------------------------------------------------------
    public class SclElementDefinition
    {
        String Name_;
        Boolean IsOptional_;
        Boolean OnlyOne_;
        Object DefaultValue_;

        public SclElementDefinition(String name, Boolean isOptional, Boolean onlyOne, Object defaultValue)
        {
            Name_ = name;
            IsOptional_ = isOptional;
            OnlyOne_ = onlyOne;
            DefaultValue_ = defaultValue;
        }

        public String Name { get { return Name_; } }

        public Boolean IsOptional { get { return IsOptional_; } }
        public Boolean OnlyOne { get { return OnlyOne_; } }
        /// <summary>
        /// Like the attribute version, this requires a non-null default.
        /// </summary>
        public String DefaultValue { get { return DefaultValue_.ToString(); } }
    }

    //----------------------------------------------------------------
    public class SclPrivateDb
    {
        /// <summary>
        /// Joined with a colon to the caller's name to form the Private type, which keeps these
        /// entries apart from other Private types.
        /// </summary>
        private static readonly String PrivatePrefix = "ZallanexSclMngTool";
        private SclElement Root;
        private String Name;
        private Private PrivRoot;
        private Dictionary<String,String> Db;
        /// <summary>
        /// False until Open finishes and again after Close; while it is false, reads return null
        /// and writes are dropped.
        /// </summary>
        private Boolean IsOk;
        public enum ValueFormatEnum
        {
            Xml,
            XmlZ
        }
        /// <summary>
        /// Stored values start with a three-letter format tag; Load reads the first three
        /// characters and understands both of these.
        /// </summary>
        private static readonly String XmlValuePrefix = "xml";
        private static readonly String XmlCompressedValuePrefix = "xmz";
        private ValueFormatEnum ValueFormat;

        private SclPrivateDb( SclElement root, String name, ValueFormatEnum valueFormat)
        {
            Root = root;
            Name = name;
            Db = new Dictionary<String, String>();
            PrivRoot = null;
            IsOk = false;
            ValueFormat = valueFormat;
        }
        /// <summary>
        /// Also sets PrivRoot, which Close needs, creating the Private when it is missing. Returns
        /// null when there is nothing to load, so Open keeps its empty dictionary.
        /// </summary>
        private Dictionary<String,String> Load()
        {
            Dictionary<String, String> ret = null;
            String newval;

            // search for existing Private, create it if not found. 
            PrivRoot = Root.AddOrUpdatePrivate(Name, out newval);

            // Get Private value and load dictionary
            String db = PrivRoot.GetValue();
            // A value of three characters or fewer carries no payload, and a tag other than "xml"
            // or "xmz" is ignored, so the db then starts empty.
            if ( !String.IsNullOrEmpty(db) &&  (db.Length > 3))
            {
                String typeVal = db.Substring(0, 3);
                String strVal = PrivRoot.GetValue().Substring(3);
                if (typeVal == XmlValuePrefix || typeVal == XmlCompressedValuePrefix)
                {
                    // Descendants skips the outer item root written by Close, which has no id, so
                    // only the inner item entries become pairs; ids must be unique for
                    // ToDictionary. Example: xml<item><item id='a' value='1' /></item> loads as a
                    // → "1".
                    XElement xdb = XElement.Parse(strVal);
                    if (xdb != null)
                    {
                        ret =(from x in xdb.Descendants("item")
                              select x).ToDictionary(x => (string)x.Attribute("id"), x=>(string)x.Attribute("value"));
                    }
                }
            }
            return ret;
        }

        /// <summary>
        /// IsOk is set even when nothing was stored, so a fresh store starts empty and writable.
        /// </summary>
        public static SclPrivateDb Open( SclElement root, String name, ValueFormatEnum valueFormat=ValueFormatEnum.Xml )
        {
            SclPrivateDb ret = new SclPrivateDb(root, PrivatePrefix + ":" + name, valueFormat);
            Dictionary<String, String> db = ret.Load();
            if(db != null)
            {
                ret.Db = db;
            }
            ret.IsOk = true;

            return ret;
        }

        /**
         * Returns the value corresponding to the key or null
         * */
        public String ReadString(String key)
        {
            String ret = null;

            if(IsOk)
            {
                Db.TryGetValue(key, out ret);
            }

            return ret;
        }

        /**
         * Store (or update) a value wih the key.
         * */
        public void WriteString(String key, String value)
        {
             if(IsOk)
             {
                 // The indexer adds a new key or overwrites an existing one.
                 Db[key] = value;
             }   
        }


        /// <summary>
        /// Null when the key is missing, empty or not an Int32: "42" gives 42, and "4.2" gives
        /// null.
        /// </summary>
        public Nullable<int> ReadInt(String key)
        {
          Nullable<int> ret = new Nullable<int>();
          String valueString = ReadString(key);

          Int32 intValue;

          if (!String.IsNullOrEmpty(valueString))
          {
              if (Int32.TryParse(valueString, out intValue))
              {
                  ret = intValue;

              }
          }

          return ret;
         
        }
        
        public void WriteInt(String key, Int32 value)
        {
            WriteString(key, value.ToString());
        }

        /// <summary>
        /// The stored text must be well-formed XML, otherwise Parse throws.
        /// </summary>
        public XElement ReadXml(String key)
        {
            XElement ret = null;
            String valueString = ReadString(key);

            if (valueString != null)
            {
                ret = XElement.Parse(valueString);
            }
            return ret;
        }
         
        public void WriteXml(String key, XElement value)
        {
            WriteString(key, value.ToString());
        }
        

        /**
         * Store changes in private. Should always be done before operations on other elements that would end with 
         * storre changes, because SCL node modification will be dissonant on writing.
         * 
         * */
         public void Close()
        {
                    // The whole dictionary is serialized as item elements under an item root; the
                    // XmlZ choice only changes the tag to "xmz", which Load reads back the same
                    // way.
                    XElement privVal = new XElement("item",
                        from x in Db
                        select new XElement("item",
                        new XAttribute("id", x.Key),
                        new XAttribute("value", x.Value)
                        ));

                    // Starts with the xml tag; the branches switch it to xmz only for XmlZ.
                    String prefix = XmlValuePrefix;
                    if (ValueFormat == ValueFormatEnum.Xml)
                    {
                        prefix = XmlValuePrefix;
                    }
                    else if (ValueFormat == ValueFormatEnum.XmlZ)
                    {
                        prefix = XmlCompressedValuePrefix;
                    }

                    PrivRoot.SetValue(prefix + privVal.ToString());
        
           // After this, PrivRoot and Db are null and IsOk is false, so reads and writes on this
           // instance do nothing; a new Open reloads the saved data.
           PrivRoot = null;
           Name = null;
           Db = null;
           IsOk = false;
        }

         /// <summary>
         /// Nothing is removed unless exactly one Private with the prefixed type exists. Removal
         /// goes through RemoveChild, so it is logged and the element is unregistered.
         /// </summary>
         public static void Delete( SclElement root, String name)
         {
             Private current;
             root.GetPrivate(PrivatePrefix + ":" + name, out current);
             if (current != null)
             {
                 root.RemoveChild(current);
             }
         }

    }
}
