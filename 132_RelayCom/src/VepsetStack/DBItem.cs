using System.Collections.Generic;
using System.Linq;
using DataModel;
using DataModel.G5;
using VelraBex.Infrastructure.Enums;

namespace RelayCom.VepsetStack
{
    /// <summary>
    /// One item of the device database as the communication stack sees it: a node of the item
    /// tree (menu, group, parameter, matrix, table, command or literal row) backed by a
    /// Parameter that holds its values.
    /// </summary>
    public class DBItem : IDBItem
    {
        public enum ItemType
        {
            parameter,
            group,
            menu,
            matrix,
            table,
            COMMAND,
            literal
        }

        private readonly List<DBItem> children = new List<DBItem>();

        /// <summary>
        /// An empty root item of the database.
        /// </summary>
        public DBItem(ParameterDB parameterDB) : this(parameterDB, new Parameter(string.Empty), ItemType.group)
        {
        }

        public DBItem(ParameterDB parameterDB, Parameter parameter, ItemType type = ItemType.parameter)
        {
            ParameterDB = parameterDB;
            Parameter = parameter;
            Type = type;
            parameter.CommObject = this;
            parameter.ParameterDB = parameterDB;
            parameter.IsLiteral = type == ItemType.literal;
        }

        public ParameterDB ParameterDB { get; }

        public Parameter Parameter { get; }

        public ItemType Type { get; }

        public string ItemName => Parameter.ItemName;

        public DBItem Parent { get; private set; }

        public bool IsLiteral => Parameter.IsLiteral;

        public ParameterFlag VepsetFlag => Parameter.VepsetFlag;

        /// <summary>
        /// Set once the item's values have been read from the device or file.
        /// </summary>
        public bool ItemReadEver { get; set; }

        public int LiteralValue => Parameter.LiteralValue;

        public bool IsSubGroup => Type == ItemType.group && Parent != null;

        /// <summary>
        /// The item a flag literal refers to.
        /// </summary>
        public DBItem VepsetFlagRef => Parameter.VepsetFlagRef?.CommObject as DBItem;

        public Parameter.AccessLevel ReadAccess { get; set; }

        public Parameter.AccessLevel WriteAccess { get; set; }

        public Parameter.AccessLevel ClearAccess { get; set; }

        public string[] RangeOptions
        {
            get => Parameter.RangeOptions;
            set => Parameter.RangeOptions = value;
        }

        public RangeType Range
        {
            get => Parameter.Range;
            set => Parameter.Range = value;
        }

        public int Length
        {
            get => Parameter.ItemLength;
            set => Parameter.ItemLength = value;
        }

        public string Description
        {
            get => Parameter.Description;
            set => Parameter.Description = value;
        }

        public int GetChildCount() => children.Count;

        public DBItem GetChild(int index) => index >= 0 && index < children.Count ? children[index] : null;

        public DBItem GetChild(string itemName) => children.FirstOrDefault(c => c.ItemName == itemName);

        public int GetChildIndex(DBItem child) => children.IndexOf(child);

        public IEnumerable<DBItem> Children => children;

        public void AddChild(DBItem child) => InsertChild(children.Count, child);

        public void InsertChild(int index, DBItem child)
        {
            child.Parent = this;
            children.Insert(index, child);
            Parameter.ChildItems.Insert(System.Math.Min(index, Parameter.ChildItems.Count), child.Parameter);
            child.Parameter.Parent = Parameter;
        }

        /// <summary>
        /// All items below this one, depth first.
        /// </summary>
        public List<DBItem> GetAllChildren() => children.SelectMany(c => new[] { c }.Concat(c.GetAllChildren())).ToList();

        public string GetUserValue(int index = 0) => Parameter.GetUserValue(index);

        public int GetUserValueLength() => Parameter.GetUserValueLength();

        public string[] GetUserValueArray() => Parameter.GetUserValueArray();

        public string[] GetDeviceValueArray() => Parameter.GetDeviceValueArray();

        public bool SetUserValue(string value) => Parameter.SetUserValue(0, value);

        public bool SetUserValue(int index, string value) => Parameter.SetUserValue(index, value);

        public string GetDeviceValue() => Parameter.GetDeviceValue(0);

        public void SetDeviceValue(string value, bool notify) => SetDeviceValue(0, value, notify);

        /// <summary>
        /// The value as read from the device or file; the item then counts as read.
        /// </summary>
        public void SetDeviceValue(int index, string value, bool notify)
        {
            Parameter.SetDeviceValue(index, value, notify);
            ItemReadEver = true;
        }

        public override string ToString() => ItemName;
    }
}
