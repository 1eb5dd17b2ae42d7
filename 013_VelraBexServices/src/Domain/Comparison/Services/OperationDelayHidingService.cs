/*
 * Hides operation delay settings in group parameters when the delay type chosen for them makes
 * them irrelevant. Each user-logic literal starts a scan of the parameters that follow it, up to
 * the next literal. A scanned parameter is processed only when it has a definite-time or
 * indefinite-time prefix and no visibility rule of its own; its delay type is read from a fixed
 * position before it, and IsHidden is set from that type's values. Errors are logged per literal
 * and do not stop the loop.
 */
using DataModel.G5;
using VelraBex.Infrastructure.Services;
using VelraBex.Services.Interfaces;
using RelayCom.VepsetStack;
using System;
using System.Collections.Generic;
using System.Linq;

namespace VelraBex.Services.Domain.Comparison.Services
{
    public class OperationDelayHidingService : IOperationDelayHidingService
    {
        private readonly ILogger logger;

        public OperationDelayHidingService(ILogger logger)
        {
            this.logger = logger;
        }

        public void ApplyOperationDelayHidingForGroupSettings(List<PGroup> groups)
        {
            foreach (var group in groups)
            {
                var parameters = group.VS_Parameter.ChildItems;
                for (var i = 0; i < parameters.Count; i++)
                {
                    var parameter = parameters[i];
                    // Only literals flagged as user logic start a scan, but the scan stops at the
                    // next literal of any kind.
                    if (parameter.IsLiteral && parameter.VepsetFlag == ParameterFlag.USER_LOGIC)
                    {
                        ApplyOperationDelayHiding(parameters, i);
                    }
                }
            }
        }

        private void ApplyOperationDelayHiding(List<Parameter> parameters, int idx)
        {
            try
            {
                const string definiteTimePrefix = "Delay_";
                var indefiniteTimePrefixes = new[] { "Tp_", "K1_", "InvDelay_" };

                // The database is taken from the first parameter, so an empty list, or one not
                // backed by a ParameterDB, is left unchanged.
                if (parameters.Count > 0 && parameters[0].ParameterDB is ParameterDB db)
                {
                    for (var i = idx + 1; i < parameters.Count; i++)
                    {
                        var parameter = parameters[i];
                        if (parameter.IsLiteral)
                        {
                            break;
                        }

                        // Parameters that already have a visibility rule are left for that rule to
                        // handle.
                        if (!string.IsNullOrEmpty(parameter.ItemName) && !db.HasVisibilityRule(parameter))
                        {
                            bool? isDefiniteTime = null;
                            // Names starting with "Delay_" count as definite time and names
                            // starting with "Tp_", "K1_" or "InvDelay_" as indefinite time; any
                            // other name is skipped.
                            if (parameter.ItemName.StartsWith(definiteTimePrefix))
                            {
                                isDefiniteTime = true;
                            }
                            else if (indefiniteTimePrefixes.Any(parameter.ItemName.StartsWith))
                            {
                                isDefiniteTime = false;
                            }

                            if (isDefiniteTime.HasValue)
                            {
                                // The delay type is looked up at the position that matches the
                                // kind of setting the prefix marks.
                                var delayType = GetDelayTypeParameter(parameters, i, isDefiniteTime.Value);
                                if(delayType != null)
                                    DetermineOperationDelayVisibility(parameter, delayType, isDefiniteTime.Value);
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                logger.Error(Infrastructure.Enums.LogPrefix.App, "OperationDelayHidingService.ApplyOperationDelayHiding()", ex);
            }
        }

        private Parameter GetDelayTypeParameter(List<Parameter> parameters, int idx, bool isDefiniteTime)
        {
            // A definite-time setting looks for its DelayType one place before it and an
            // indefinite-time setting two places before it. For example, a "Tp_" parameter at
            // index 7 reads index 5. A computed position of 0 or less yields no delay type.
            int delayIdx = isDefiniteTime ? idx - 1 : idx - 2;
            if (delayIdx > 0 && delayIdx < parameters.Count)
            {
                var par = parameters[delayIdx];
                if (par.ItemName.StartsWith("DelayType"))
                {
                    return par;
                }
            }

            return null;
        }

        /// <summary>
        /// Shows the setting if any slot of the delay type allows it: definite time is allowed by
        /// "DT" or a single space, indefinite time by any value other than "DT". For example,
        /// values "DT" and "X" show both kinds, while values that are all "DT" hide indefinite-time
        /// settings.
        /// </summary>
        private void DetermineOperationDelayVisibility(Parameter param, Parameter delayType, bool isDefiniteTime)
        {
            bool found = false;

            for (int j = 0; j < delayType.GetUserValueLength(); j++)
            {
                string val = delayType.GetUserValue(j);
                if ((isDefiniteTime && (val == "DT" || val == " ")) || (!isDefiniteTime && val != "DT"))
                {
                    found = true;
                    break;
                }
            }

            // With a zero-length delay type no slot matches, so the setting is hidden.
            param.IsHidden = !found;
        }
    }
}
