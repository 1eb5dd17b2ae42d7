using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Linq;
using DataModel.G5;
using VelraBex.Common.Common;
using VelraBex.Infrastructure.Translator;

namespace RelayCom.VepsetStack
{
    /// <summary>
    /// The parameter database of one device or configuration file: the item tree, the menus
    /// (views) with their groups, metainfo and dependency rules. Items are found by name.
    /// </summary>
    public class ParameterDB : IParameterDB
    {
        private readonly Dictionary<string, DBItem> items = new Dictionary<string, DBItem>();
        private readonly List<DBMenuItem> menus = new List<DBMenuItem>();
        private readonly Dictionary<string, string> metainfo = new Dictionary<string, string>();
        private readonly Dictionary<string, List<string>> linkedItems = new Dictionary<string, List<string>>();

        public ParameterDB(Device device = null, ITranslator translator = null)
        {
            Device = device;
            Translator = translator;
            Root = new DBItem(this);
            if (device != null)
            {
                device.ParameterDB = this;
            }
        }

        public event Action<object> OnMenuRootChanged;

        public event Action<object, int, PGroup> OnGroupAdded;

        public event Action<object, int, PGroup> OnGroupRemoved;

        public event Action<object, PGroup> OnGroupContentChanged;

        public Device Device { get; }

        public DBItem Root { get; }

        public ITranslator Translator { get; set; }

        public Parameter.AccessLevel CurrentAccessLevel { get; set; } = Parameter.AccessLevel.Configurator;

        public Guid UniqueId { get; } = Guid.NewGuid();

        public ConfigurationStructure ConfigurationStructure { get; set; }

        public ConcurrentDictionary<string, RuleDefinition> DependencyRules { get; set; } = new ConcurrentDictionary<string, RuleDefinition>();

        /// <summary>
        /// Adds an item under parent (the root when null) and indexes it by name.
        /// </summary>
        public DBItem AddItem(DBItem parent, Parameter parameter, DBItem.ItemType type = DBItem.ItemType.parameter)
        {
            var item = new DBItem(this, parameter, type);
            (parent ?? Root).AddChild(item);
            if (!string.IsNullOrEmpty(parameter.ItemName) && type != DBItem.ItemType.literal)
            {
                items[parameter.ItemName] = item;
            }

            return item;
        }

        /// <summary>
        /// Adds an item as a device description names it: name, description, range, options, the
        /// storage size of a value and the number of values.
        /// </summary>
        public DBItem AddItem(DBItem parent, string itemName, string description, VelraBex.Infrastructure.Enums.RangeType range, string[] rangeOptions,
            int itemLength = 0, int length = 1, DBItem.ItemType type = DBItem.ItemType.parameter)
        {
            var parameter = new Parameter(itemName, length) { Description = description, Range = range, RangeOptions = rangeOptions, ItemLength = itemLength };
            return AddItem(parent, parameter, type);
        }

        /// <summary>
        /// Adds a view: a group item named name under the root, shown as a menu.
        /// </summary>
        public DBMenuItem AddMenu(string name, string description, ParameterFlag viewType = ParameterFlag.NULL, string folder = null)
        {
            var groupItem = AddItem(null, new Parameter(name) { Description = description }, DBItem.ItemType.group);
            var group = new PGroup(groupItem.Parameter, viewType) { Folder = folder };
            var menu = new DBMenuItem(this, groupItem, group, viewType);
            menus.Add(menu);
            OnGroupAdded?.Invoke(this, menus.Count - 1, group);
            return menu;
        }

        public DBItem FindDBItem(string itemName) => itemName != null && items.TryGetValue(itemName, out var item) ? item : null;

        /// <summary>
        /// The item of that name; a new one under the root when there is none.
        /// </summary>
        public DBItem ObtainDBItem(string itemName) => FindDBItem(itemName) ?? AddItem(null, new Parameter(itemName));

        public Parameter FindParameter(string dbName) => FindDBItem(dbName)?.Parameter;

        public PGroup FindPGroup(string dbName) => FindMenu(dbName)?.PGroup;

        public DBMenuItem FindMenu(string itemName) => menus.FirstOrDefault(m => m.VS_DBItem.ItemName == itemName);

        public List<DBMenuItem> GetAllMenus() => menus.ToList();

        public List<PGroup> GetGroupList() => menus.Select(m => m.PGroup).ToList();

        public List<DBItem> GetAllDbItems() => items.Values.ToList();

        /// <summary>
        /// The groups of the views linked to itemName.
        /// </summary>
        public List<PGroup> GetLinkedDataItems(string itemName)
        {
            return linkedItems.TryGetValue(itemName, out var list) ? list.Select(FindPGroup).Where(g => g != null).ToList() : new List<PGroup>();
        }

        public bool HasMimicGroup() => FindDBItem("VS_Mimic_group") != null;

        public void SetMetainfo(string name, string value) => metainfo[name] = value;

        public string GetMetainfo(string name) => metainfo.TryGetValue(name, out var value) ? value : null;

        /// <summary>
        /// Takes each metainfo value from the item of the same name.
        /// </summary>
        public void UpdateMetainfoFromDB()
        {
            foreach (var name in metainfo.Keys.ToList())
            {
                var item = FindDBItem(name);
                if (item != null)
                {
                    metainfo[name] = item.Parameter.GetUserValue(0);
                }
            }
        }

        public bool UICanRead(Parameter parameter) => AccessOf(parameter, i => i.ReadAccess) <= CurrentAccessLevel;

        public bool UICanWrite(Parameter parameter) => AccessOf(parameter, i => i.WriteAccess) <= CurrentAccessLevel;

        public bool UICanClear(Parameter parameter) => AccessOf(parameter, i => i.ClearAccess) <= CurrentAccessLevel;

        public bool AddRule(RuleDefinition item)
        {
            return DependencyRules.TryAdd(item.Source?.ItemName + "|" + DependencyRules.Count, item);
        }

        public IList<RuleDefinition> GetVisibilityRules(Parameter parameter)
        {
            return DependencyRules.Values.Where(r => IsVisibilityRule(r) && r.Targets.Any(t => t.TargetParameter == parameter)).ToList();
        }

        public bool HasVisibilityRule(Parameter parameter) => GetVisibilityRules(parameter).Any();

        /// <summary>
        /// Visible unless a visibility rule targeting it evaluated to false at that index.
        /// </summary>
        public bool GetRuleResultForVisibility(Parameter parameter, int index) => RuleResult(parameter, index, IsVisibilityRule);

        public bool GetRuleResultForEnable(Parameter parameter, int index) => RuleResult(parameter, index, r => !IsVisibilityRule(r));

        public bool GetRuleResultForMenuVisibility(Parameter parameter) => RuleResult(parameter, 0, IsVisibilityRule);

        private bool RuleResult(Parameter parameter, int index, Func<RuleDefinition, bool> kind)
        {
            foreach (var target in DependencyRules.Values.Where(kind).SelectMany(r => r.Targets).Where(t => t.TargetParameter == parameter && t.IsApplied))
            {
                var results = target.ResultArray;
                if (results != null && index < results.Length ? !results[index] : !target.Result)
                {
                    return false;
                }
            }

            return true;
        }

        private static bool IsVisibilityRule(RuleDefinition rule)
        {
            return rule.RuleFlag == ParameterFlag.VisibilityDependencyRule || rule.RuleFlag == ParameterFlag.VISIBILITY_RULE
                || rule.RuleFlag == ParameterFlag.VISIBILITY_OR_RULE || rule.RuleFlag == ParameterFlag.VISIBILITY_INVERSION_RULE;
        }

        private static Parameter.AccessLevel AccessOf(Parameter parameter, Func<DBItem, Parameter.AccessLevel> access)
        {
            return parameter?.CommObject is DBItem item ? access(item) : Parameter.AccessLevel.User;
        }
    }
}
