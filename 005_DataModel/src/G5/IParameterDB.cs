/*
 * Parameter database that is queried by key. FindParameter and FindPGroup look items up by name,
 * and events report changes to the menu root and to groups being inserted, removed or changed. It
 * also holds the current access level, UI read, write and clear checks, metadata stored outside
 * the database, and dependency rules that AddRule registers and the GetRuleResult methods evaluate
 * for each parameter and index.
 */
using System;
using System.Collections.Generic;
using System.Collections.Concurrent;
using VelraBex.Infrastructure.Translator;

namespace DataModel.G5
{
    /// <summary>
    /// 参数数据库查询接口：
    /// 可以直接按参数key来查找参数
    /// </summary>
    public interface IParameterDB
    {
        ITranslator Translator { get; }

        Parameter.AccessLevel CurrentAccessLevel { get; set; }

        Guid UniqueId { get; }

        // 存储和读取不属于数据库的信息，由外部实现
        void SetMetainfo(string name, string value);
        string GetMetainfo(string name);

        /// <summary>
        /// 第一级菜单的变化事件：通知MainViewModel，由MainViewModel刷新菜单
        /// 如果装置是新的MMI菜单；这个事件永远不会被触发；
        /// </summary>
        event Action<object> OnMenuRootChanged;

        /// <summary>
        /// 某个组被插入或删除时，触发；
        /// 只含Menu上固定的组，在接受了协议报文之后，Menu的组的内容都已经确定了，不会再新增或删除
        /// CurrentPage的组，是临时的，用户进入不同的组，会反复插入/删除CurrentPage的组
        /// </summary>
        event Action<object, int, PGroup> OnGroupAdded;
        event Action<object, int, PGroup> OnGroupRemoved;
        List<PGroup> GetGroupList();

        /// <summary>
        /// 某个组的内容发生变化时
        /// </summary>
        event Action<object, PGroup> OnGroupContentChanged;

        Parameter FindParameter(string dbName);
        PGroup FindPGroup(string dbName);

        bool UICanRead(Parameter parameter);
        bool UICanWrite(Parameter parameter);
        bool UICanClear(Parameter parameter);

        //将Device端的规则放到UI上执行，减轻回路负担
        bool AddRule(RuleDefinition item);

        bool GetRuleResultForVisibility(Parameter parameter, int index);
        bool GetRuleResultForEnable(Parameter parameter, int index);
        bool GetRuleResultForMenuVisibility(Parameter parameter);

        /// <summary>
        /// A ConcurrentDictionary keyed by string, so several threads can add and read rules
        /// without extra locking around the dictionary itself.
        /// </summary>
        ConcurrentDictionary<string,RuleDefinition> DependencyRules { get; set; }
    }
}
