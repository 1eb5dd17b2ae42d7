/*
 * A rule that applies a source Parameter to its Target through the parameter database, optionally
 * at an index, using OptionItems and SourceRangeOptionCount; IsValid reports whether it is usable.
 */
using System.Collections.Generic;

namespace DataModel.G5.DependencyRules
{
    public interface IPropertyDependencyRule
    {
        Parameter Target { get; set; }

        List<Parameter> OptionItems { get; set; }

        int SourceRangeOptionCount { get; set; }

        void ApplyRule(Parameter source, IParameterDB parameterDb);

        void ApplyRule(Parameter source, IParameterDB parameterDb, int index);

        bool IsValid();
    }
}
