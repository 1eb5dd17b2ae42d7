/*
 * An AutoMapper profile that registers every object map the UI uses: setting-file groups, settings
 * and matrices become device and display models, XML setting-name elements become SettingName
 * records, and dynamic ExpandoObject rules become SettingRuleModel view models. Several maps read
 * named properties from a source and fall back to an empty string when the property is absent or
 * of the wrong kind. The same-type maps for rule sets, templates and projects let one instance be
 * mapped onto another of its own type. Everything is set up in the constructor, so the profile
 * must be added to a mapper configuration before any map is used.
 */
using AutoMapper;

using Lorvenia.Data.DeviceModels;
using Lorvenia.Data.Enums;
using Lorvenia.Data.Extensions;
using Lorvenia.Data.Models;
using Lorvenia.MVVM.Wrappers;
using Lorvenia.SettingConverter;
using Lorvenia.SettingConverter.Rules;
using Lorvenia.SettingConverter.SettingFiles;
using Lorvenia.SettingConverter.SettingFiles.Matrices;

using System;
using System.Collections.Generic;
using System.Dynamic;
using System.Linq;
using System.Xml.Linq;

namespace Lorvenia.UI.Profiles
{
    public class MapperProfile : Profile
    {
        #region Constructor
        public MapperProfile()
        {
            #region Common Map
            // Bag is mapped from the whole source, so the model keeps a reference to the matrix it
            // came from alongside the display name.
            CreateMap<Matrix, NamedModel>().ForMember(x => x.Name, opts => opts.MapFrom(x => x.FullDisplayName)).
                                            ForMember(x => x.Bag, opts => opts.MapFrom(x => x));

            CreateMap<GenericParameter, UISettingModel>().ForMember(x => x.AffectedSetting, opts => opts.MapFrom(y => y.FullDisplayName));

            CreateMap<GenericParameter, ConditionModel>();

            // Parameters whose Convertible flag is false are dropped before mapping, so a group
            // with none convertible ends up with an empty Parameters list.
            CreateMap<Lorvenia.SettingConverter.SettingFiles.SettingGroup, Lorvenia.Data.DeviceModels.GenericGroup>().
                ForMember(x => x.Parameters, opt => opt.MapFrom(y => y.Parameters.Where(z => z.Convertible)));

            // The composite Id is flattened into four separate IdSetting fields, and Bag keeps the
            // source setting.
            CreateMap<Lorvenia.SettingConverter.SettingFiles.Setting, Lorvenia.Data.DeviceModels.GenericParameter>()
                .ForMember(x => x.Bag, opts => opts.MapFrom(y => y))
                .ForMember(x => x.IdSettingFileType, opts => opts.MapFrom(y => y.Id.ItemSource))
                .ForMember(x => x.IdSettingFullName, opts => opts.MapFrom(y => y.Id.ItemFullName))
                .ForMember(x => x.IdSettingName, opts => opts.MapFrom(y => y.Id.ItemName))
                .ForMember(x => x.IdSettingProperty, opts => opts.MapFrom(y => y.Id.ItemProperty))
                .ForMember(x => x.Value, opts => opts.MapFrom((parameter, model) =>
                        {
                            // Value is read from a scalar "Value" property; if the match fails,
                            // including on null, Value becomes an empty string rather than null.
                            var property = parameter.GetProperty("Value");

                            if (property is SettingScalarProperty setting)
                            {
                                return (setting).GetValue();
                            }

                            return string.Empty;
                        }));
            #endregion Common Map

            // Unlike the generic map, Value and ValuePrev here come from vector properties, while
            // Length and Range still come from scalar ones.
            CreateMap<Lorvenia.SettingConverter.SettingFiles.VampsetFileParameter, Lorvenia.Data.DeviceModels.P5Parameter>()
                .ForMember(x => x.IdSettingFileType, opts => opts.MapFrom(y => y.Id.ItemSource))
                .ForMember(x => x.IdSettingFullName, opts => opts.MapFrom(y => y.Id.ItemFullName))
                .ForMember(x => x.IdSettingName, opts => opts.MapFrom(y => y.Id.ItemName))
                .ForMember(x => x.IdSettingProperty, opts => opts.MapFrom(y => y.Id.ItemProperty))
                .ForMember(x => x.Name, opts => opts.MapFrom(y => y.Name))
                .ForMember(x => x.Value, opts => opts.MapFrom((parameter, model) =>
                {
                    var property = parameter.GetProperty("Value");

                    if (property is SettingVectorProperty setting)
                    {
                        // An empty vector returns an empty string before GetValue(0) is called;
                        // otherwise only the first entry is kept, so values [7, 9] map to 7.
                        if (setting.Values.Count == 0)
                        {
                            return string.Empty;
                        }

                        return (setting).GetValue(0);
                    }

                    return string.Empty;
                }))
                .ForMember(x => x.Desc, opts => opts.MapFrom((parameter, model) => !string.IsNullOrEmpty(parameter.TranslatedDescription) ? parameter.TranslatedDescription : string.Empty))
                .ForMember(x => x.ValuePrev, opts => opts.MapFrom((parameter, model) =>
                {
                    // ValuePrev follows the same rule as Value: first vector entry, or an empty
                    // string when the property is missing, not a vector, or empty.
                    var property = parameter.GetProperty("ValuePrev");

                    if (property is SettingVectorProperty setting)
                    {
                        if (setting.Values.Count == 0)
                        {
                            return string.Empty;
                        }

                        return (setting).GetValue(0);
                    }

                    return string.Empty;
                }))
                .ForMember(x => x.Length, opts => opts.MapFrom((parameter, model) =>
                {
                    // Length and Range are taken only from scalar properties; a vector property of
                    // that name yields an empty string.
                    var property = parameter.GetProperty("Length");

                    if (property is SettingScalarProperty setting)
                    {
                        return (setting as SettingScalarProperty).GetValue();
                    }

                    return string.Empty;
                }))
                .ForMember(x => x.Range, opts => opts.MapFrom((parameter, model) =>
                {
                    var property = parameter.GetProperty("Range");

                    if (property is SettingScalarProperty setting)
                    {
                        return (setting as SettingScalarProperty).GetValue();
                    }

                    return string.Empty;
                }));

            // The child element names below are qualified with this namespace, so lookups by bare
            // name would find nothing.
            XNamespace ns = "http://www.zallanex-electric.com/LORVENIA/SettingConverter/SettingNames";
            // The id and name children are required: Element returns null when one is missing, and
            // reading Value on it then throws.
            CreateMap<XElement, SettingName>()
                        .ForMember(x => x.Id, opts => opts.MapFrom(p => p.Element(ns + "id").Value))
                        .ForMember(x => x.Name, opts => opts.MapFrom(p => p.Element(ns + "name").Value))
                        .ForMember(x => x.FullDisplayName, opts => opts.MapFrom(p => BuildPath(ns, p)));

            #region Mapper Models -> View Models

            // ConversionType is read as a string under the key "ConversionType" and parsed
            // case-sensitively; a missing key, a non-string value or an unknown name makes the map
            // throw.
            CreateMap<ExpandoObject, SettingRuleModel>()
                .ForMember(x => x.ConversionType, opts => opts.MapFrom(p => (ConversionType)Enum.Parse(typeof(ConversionType), (p as IDictionary<string, object>)["ConversionType"] as string)))
                .ForMember(x => x.Conditions, opts => opts.MapFrom(p => CreateListConditions(p)));
            #endregion Mapper Models -> View Models
            #region Reverse Mapper Models -> Domain Models

            #region SettingRule
            // These same-type maps carry members from one instance onto another of the same type,
            // for example when edits are written back to a domain object.
            CreateMap<SettingRuleSet, SettingRuleSet>();
            CreateMap<SettingRuleSubset, SettingRuleSubset>();
            CreateMap<SettingRule, SettingRule>();
            #endregion SettingRule

            #region MatrixRule
            CreateMap<MatrixRuleSet, MatrixRuleSet>();
            CreateMap<MatrixRuleSubset, MatrixRuleSubset>();
            CreateMap<MatrixRule, MatrixRule>();
            #endregion MatrixRule

            #region Template
            CreateMap<ConversionTemplateInfo, ConversionTemplateInfo>();
            CreateMap<ConversionTemplate, ConversionTemplate>();
            // Name, Value and Notes are ignored, so the wrapper keeps whatever it sets for them
            // itself; only Bag receives the source variable.
            CreateMap<ConversionTemplateVariable, VariableWrapper>()
                .ForMember(x => x.Bag, opts => opts.MapFrom(y => y))
                .ForMember(x => x.Name, opts => opts.Ignore())
                .ForMember(x => x.Value, opts => opts.Ignore())
                .ForMember(x => x.Notes, opts => opts.Ignore());

            #endregion Template
            #endregion Reverse Mapper Models -> Domain Models

            #region ViewModel
            CreateMap<ProjectModel, ProjectModel>();
            #endregion ViewModel
        }
        #endregion Constructor

        #region Functions
        #region CreateListConditions
        /// <summary>
        /// Conditions are built by the GetConditions extension on the ExpandoObject.
        /// </summary>
        private System.Collections.Generic.IList<ConditionModel> CreateListConditions(ExpandoObject item)
        {
            return item.GetConditions();
        }
        #endregion CreateListConditions

        #region BuildPath
        /// <summary>
        /// Builds a display path by walking up the ancestors and prepending each name with " -&gt;
        /// ", stopping before the document root; for root &gt; A &gt; B &gt; C it yields "A -&gt; B
        /// -&gt; C".
        /// </summary>
        private string BuildPath(XNamespace ns, XElement xElement)
        {
            // If the element has no name child the path starts as null, and a named parent A then
            // gives "A -> " because null concatenates as empty.
            string path = xElement.Element(ns + "name")?.Value;
            XElement parent = xElement.Parent;

            // the document root is not part of the path
            while (parent != null && parent.Parent != null)
            {
                XElement x = parent;
                parent = parent.Parent;

                var x1 = x.Element(ns + "name")?.Value;

                // the xml file sometimes seems to contains groups with empty names, in which case we don't add them to the path
                if (!string.IsNullOrWhiteSpace(x1))
                {
                    // Prepending keeps the outermost ancestor first, and unnamed groups are
                    // skipped so no doubled arrows appear.
                    path = x1 + " -> " + path;
                }
            }
            return path;
        }

        #endregion BuildPath
        #endregion Functions
    }
}
