/*
 * Loads a name-mapping XML file into three lists of Node, one per protocol section, using a single
 * forward-only reader. The constructor does all the work: Read opens the file, ReadType consumes
 * elements up to the end tag of each section in turn, and ReadNode turns each element that has
 * attributes into a Node. A Node carries four optional strings (match pattern, new name, text to
 * add, text to remove), which TreeConverter tests for emptiness.
 */
namespace TORVATRA.TreeMap
{
    using System;
    using System.Collections.Generic;
    using System.Diagnostics;
    using System.Xml;


    /// <summary>
    /// The lists are filled once in the constructor; after a read failure all three properties
    /// return null rather than empty lists.
    /// </summary>
    internal class MapReader
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private List<Node> mIec103Map;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private List<Node> mModbusMap;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private List<Node> mCourierMap;

        public MapReader(string path)
        {
            Read(path);
        }

        public List<Node> IECMap
        {
            get { return mIec103Map; }
        }

        public List<Node> ModbusMap
        {
            get { return mModbusMap; }
        }

        public List<Node> CourierMap
        {
            get { return mCourierMap; }
        }

        private void Read (string path)
        {
            XmlReader reader = null;

            try
            {
                mIec103Map = new List<Node>();
                mModbusMap = new List<Node>();
                mCourierMap = new List<Node>();

                // Clearing XmlResolver stops the reader from fetching external entities or DTDs
                // referenced by the file.
                reader = new XmlTextReader(path) { XmlResolver = null };

                // All three calls share one reader, so the file must list Modbus, then
                // IEC870-5-103, then Courier; a section out of this order is absorbed by whichever
                // call is running.
                ReadType(reader, mModbusMap, "Modbus");
                ReadType(reader, mIec103Map, "IEC870-5-103");
                ReadType(reader, mCourierMap, "Courier");
            }
            catch
            {
                // Any parse or I/O error throws away partial results, so callers see null instead
                // of half-filled lists.
                mIec103Map = null;
                mModbusMap = null;
                mCourierMap  = null;
            }
            finally
            {
                // Closing in finally releases the file on both success and failure.
                if (reader != null && reader.ReadState != ReadState.Closed)
                {
                    reader.Close();
                }
            }
            
        }

        /// <summary>
        /// Adds every element that has attributes until an end tag named type appears, including
        /// the section element itself if it has any. An empty-element tag such as &lt;Modbus/&gt;
        /// produces no EndElement and does not end the section; with no end tag the loop runs to
        /// the end of the document and later calls find nothing.
        /// </summary>
        private void ReadType (XmlReader reader, List<Node> list, string type)
        {
            while (reader.Read())
            {
                if (reader.NodeType == XmlNodeType.Element && reader.HasAttributes)
                {
                    list.Add(ReadNode(reader));
                }
                // After ReadNode the reader sits on an attribute, so this check only matches on a
                // later Read that lands on the end tag.
                if (reader.NodeType == XmlNodeType.EndElement && reader.Name.Equals(type))
                {
                    break;
                }
            }
        }

        /// <summary>
        /// Only the attributes name, new, add and remove are copied, and other attributes are
        /// ignored. Missing ones stay empty strings. The reader is left on the last attribute,
        /// which the next Read moves past.
        /// </summary>
        private Node ReadNode (XmlReader reader)
        {
            var node = new Node();

            for (int i = 0; i < reader.AttributeCount; i++)
            {
                reader.MoveToAttribute(i);

                if (reader.Name.Equals("name"))
                {
                    node.Name = reader.Value;
                } 
                else if (reader.Name.Equals("new"))
                {
                    node.NewName = reader.Value;
                }
                else if (reader.Name.Equals("add"))
                {
                    node.Add = reader.Value;
                }
                else if (reader.Name.Equals("remove"))
                {
                    node.Remove = reader.Value;
                }
            }

            return node;
        }
    }

    /// <summary>
    /// With the parameterless constructor every field starts as an empty string; the IsEmpty checks
    /// treat null and empty alike.
    /// </summary>
    [DebuggerDisplay("Name = {mName}, Add = {mAdd}, New name = {mNew}, Remove = {mRemove}")]
    internal class Node
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string mName;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string mNew;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string mAdd;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string mRemove;

        public Node() : this(string.Empty, string.Empty, string.Empty, string.Empty)
        {
        }

        /// <summary>
        /// Parameter order is name, add, newName, remove, unlike the property order.
        /// </summary>
        public Node(string name, string add, string newName, string remove)
        {
            mAdd = add;
            mName = name;
            mNew = newName;
            mRemove = remove;
        }

        public string Name
        {
            get { return mName; }
            set { mName = value;}
        }

        public string NewName
        {
            get { return mNew; }
            set { mNew = value; }
        }

        public string Add
        {
            get { return mAdd; }
            set { mAdd = value; }
        }

        public string Remove
        {
            get { return mRemove; }
            set { mRemove = value; }
        }

        public bool NameIsEmpty
        {
            get { return string.IsNullOrEmpty(mName); }
        }

        public bool NewNameIsEmpty
        {
            get { return string.IsNullOrEmpty(mNew); }
        }

        public bool AddIsEmpty
        {
            get { return string.IsNullOrEmpty(mAdd); }
        }

        public bool RemoveIsEmpty
        {
            get { return string.IsNullOrEmpty(mRemove); }
        }

        public bool IsEmpty
        {
            get
            {
                return string.IsNullOrEmpty(mRemove) &&
                       string.IsNullOrEmpty(mNew) &&
                       string.IsNullOrEmpty(mName) &&
                       string.IsNullOrEmpty(mAdd);
            }
        }

        /// <summary>
        /// Writes one line per non-empty field; a fully empty node yields an empty string.
        /// </summary>
        public override string ToString()
        {
            var sb = new System.Text.StringBuilder();

            if (!NameIsEmpty)
            {
                sb.AppendLine(string.Format("Name = \"{0}\"", mName));
            }
            if (!NewNameIsEmpty)
            {
                sb.AppendLine(string.Format("New name = \"{0}\"", mNew));
            }
            if (!AddIsEmpty)
            {
                sb.AppendLine(string.Format("Add = \"{0}\"", mAdd));
            }
            if (!RemoveIsEmpty)
            {
                sb.AppendLine(string.Format("Remove = \"{0}\"", mRemove));
            }

            return sb.ToString();
        }
    }
}
