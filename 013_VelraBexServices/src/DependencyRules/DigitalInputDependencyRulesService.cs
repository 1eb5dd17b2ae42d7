/*
 * Validates the custom nominal settings of a digital input slot against three rules and writes
 * each rule's tooltip message into the table's validation row, or clears it when the rule holds or
 * does not apply. CheckRuleForParameter re-runs only the rules that read the changed parameter,
 * while ApplyAllCustomRules runs all three for a slot. Each rule reads per-slot user values from
 * the parameter database by index and parses them as doubles. A rule leaves the row untouched when
 * the slot has no validation row, when the nominal option parameter is missing, or when either of
 * its two input parameters is missing.
 */
using DataModel.G5;
using DataModel.G5.DependencyRules;
using DataModel.G5.DependencyRules.Parameters;
using VelraBex.Services.Properties;
using System.Globalization;

namespace VelraBex.Services.DependencyRules
{
    public class DigitalInputDependencyRulesService:IDigitalInputDependencyRulesService
    {
        public void CheckRuleForParameter(IParameterDB parameterDb, DigitalInputTable table, Parameter parameter, int index)
        {
            // Rule one reads the pick-up and drop-off ratios, so only a change to one of those two
            // re-runs it.
            if (parameter.ItemName == DigitalInputConfigurationItemNames.SlotPickUpRatioItemName || 
                parameter.ItemName == DigitalInputConfigurationItemNames.SlotDropOffRatioItemName) 
            {
                CheckFirstCustomRule(parameterDb, table, index);
            }

            // Rule two reads the drop-off ratio and the nominal voltage.
            if (parameter.ItemName == DigitalInputConfigurationItemNames.SlotDropOffRatioItemName || 
                parameter.ItemName == DigitalInputConfigurationItemNames.SlotNominalVoltageItemName) 
            {
                CheckSecondCustomRule(parameterDb, table, index);
            }

            // Rule three reads the pick-up ratio and the nominal voltage.
            if (parameter.ItemName == DigitalInputConfigurationItemNames.SlotPickUpRatioItemName || 
                parameter.ItemName == DigitalInputConfigurationItemNames.SlotNominalVoltageItemName) 
            {
                CheckThirdCustomRule(parameterDb, table, index);
            }
        }

        /// <summary>
        /// Each rule writes its own result field, so the three calls do not affect one another and
        /// their order has no effect.
        /// </summary>
        public void ApplyAllCustomRules(IParameterDB parameterDb, DigitalInputTable table, int index)
        {
            CheckFirstCustomRule(parameterDb, table, index);
            CheckSecondCustomRule(parameterDb, table, index);
            CheckThirdCustomRule(parameterDb, table, index);
        }

        /// <summary>
        /// Flags a slot whose pick-up ratio is not above its drop-off ratio. For example, pick-up
        /// 80 with drop-off 85 sets the message, equal values also set it, and pick-up 90 with
        /// drop-off 85 clears it.
        /// </summary>
        private void CheckFirstCustomRule(IParameterDB parameterDb, DigitalInputTable table, int index)
        {
            if (!table.ValidationRows.ContainsKey(index))
            {
                return;
            }

            Parameter slotNominalOption = parameterDb.FindParameter(DigitalInputConfigurationItemNames.SlotNominalOptionItemName);

            if (slotNominalOption == null)
            {
                return;
            }

            // The invariant upper-casing makes the mode match independent of the user value's
            // letter case and of the current culture.
            var slotNominalMode = slotNominalOption.GetUserValue(index).ToUpperInvariant();
            // Outside the custom DC and AC modes the rule does not apply, so any earlier message
            // is cleared.
            if (slotNominalMode != DigitalInputConfigurationNominalMode.CustomDc && slotNominalMode != DigitalInputConfigurationNominalMode.CustomAc)
            {
                table.ValidationRows[index].FirstRuleResult = string.Empty;
                return;
            }

            Parameter slotPickUpRatio = parameterDb.FindParameter(DigitalInputConfigurationItemNames.SlotPickUpRatioItemName);
            Parameter slotDropOffRatio = parameterDb.FindParameter(DigitalInputConfigurationItemNames.SlotDropOffRatioItemName);

            if (slotPickUpRatio != null && slotDropOffRatio != null)
            {
                var slotPickUpRatioValue = slotPickUpRatio.GetUserValue(index);
                var slotDropOffRatioValue = slotDropOffRatio.GetUserValue(index);

                double pickUpRatioResult = 0.0;
                double dropOffRatioResult = 0.0;

                // TryParse uses the current culture; if either value fails to parse, the message
                // is cleared rather than set.
                bool parsePickUpRatio = double.TryParse(slotPickUpRatioValue, out pickUpRatioResult);
                bool parseDropOffRatio = double.TryParse(slotDropOffRatioValue, out dropOffRatioResult);

                if (parsePickUpRatio && parseDropOffRatio && pickUpRatioResult <= dropOffRatioResult)
                {
                    table.ValidationRows[index].FirstRuleResult = string.Format(Resources.digitalInput_firstRuleIsNotMetTooltip, GetSlotName(parameterDb, index));
                }
                else
                {
                    table.ValidationRows[index].FirstRuleResult = string.Empty;
                }
            }
        }

        /// <summary>
        /// Flags a slot whose drop-off ratio times nominal voltage divided by 100 is below 12. For
        /// example, 50 × 20 / 100 = 10 sets the message, while 60 × 24 / 100 = 14.4 clears it.
        /// </summary>
        private void CheckSecondCustomRule(IParameterDB parameterDb, DigitalInputTable table, int index)
        {
            if (!table.ValidationRows.ContainsKey(index))
            {
                return;
            }

            Parameter slotNominalOption = parameterDb.FindParameter(DigitalInputConfigurationItemNames.SlotNominalOptionItemName);

            if (slotNominalOption == null)
            {
                return;
            }

            var slotNominalMode = slotNominalOption.GetUserValue(index).ToUpperInvariant();
            if (slotNominalMode != DigitalInputConfigurationNominalMode.CustomDc && slotNominalMode != DigitalInputConfigurationNominalMode.CustomAc)
            {
                table.ValidationRows[index].SecondRuleResult = string.Empty;
                return;
            }

            Parameter slotDropOffRatio = parameterDb.FindParameter(DigitalInputConfigurationItemNames.SlotDropOffRatioItemName);
            Parameter slotNominalVoltage = parameterDb.FindParameter(DigitalInputConfigurationItemNames.SlotNominalVoltageItemName);

            if (slotDropOffRatio != null && slotNominalVoltage != null)
            {
                var slotDropOffRatioValue = slotDropOffRatio.GetUserValue(index);
                var slotNominalVoltageValue = slotNominalVoltage.GetUserValue(index);

                double dropOffRatioResult = 0.0;
                double nominalVoltageResult = 0.0;

                bool parseDropOffRatio = double.TryParse(slotDropOffRatioValue, out dropOffRatioResult);
                bool parseNominalVoltage = double.TryParse(slotNominalVoltageValue, out nominalVoltageResult);

                if (parseDropOffRatio && parseNominalVoltage)
                {
                    // Dividing by 100 treats the ratio as a percentage of the nominal voltage.
                    double multiplicationResult = dropOffRatioResult * nominalVoltageResult / 100.0;

                    if (multiplicationResult < 12)
                    {
                        // The computed level is shown with two decimals in invariant culture, for
                        // example "10.00", together with the slot name.
                        table.ValidationRows[index].SecondRuleResult = string.Format(Resources.digitalInput_secondRuleIsNotMetTooltip, multiplicationResult.ToString("F2", CultureInfo.InvariantCulture), GetSlotName(parameterDb, index));
                        return;
                    }
                }

                // Reached when the level is 12 or more, or when either value fails to parse.
                table.ValidationRows[index].SecondRuleResult = string.Empty;
            }
        }

        /// <summary>
        /// Applies only in custom AC mode and flags a pick-up ratio times nominal voltage divided
        /// by 100 above 154. For example, 80 × 200 / 100 = 160 sets the message, while exactly 154
        /// passes.
        /// </summary>
        private void CheckThirdCustomRule(IParameterDB parameterDb, DigitalInputTable table, int index)
        {
            if (!table.ValidationRows.ContainsKey(index))
            {
                return;
            }

            Parameter slotNominalOption = parameterDb.FindParameter(DigitalInputConfigurationItemNames.SlotNominalOptionItemName);

            if (slotNominalOption == null)
            {
                return;
            }

            var slotNominalMode = slotNominalOption.GetUserValue(index).ToUpperInvariant();
            // Custom DC and every other mode clear this message, unlike the first two rules, which
            // also check custom DC.
            if (slotNominalMode != DigitalInputConfigurationNominalMode.CustomAc)
            {
                table.ValidationRows[index].ThirdRuleResult = string.Empty;
                return;
            }

            Parameter slotPickUpRatio = parameterDb.FindParameter(DigitalInputConfigurationItemNames.SlotPickUpRatioItemName);
            Parameter slotNominalVoltage = parameterDb.FindParameter(DigitalInputConfigurationItemNames.SlotNominalVoltageItemName);

            if (slotPickUpRatio != null && slotNominalVoltage != null)
            {
                var slotPickUpRatioValue = slotPickUpRatio.GetUserValue(index);
                var slotNominalVoltageValue = slotNominalVoltage.GetUserValue(index);

                double pickUpRatioResult = 0.0;
                double nominalVoltageResult = 0.0;

                bool parsePickUpRatio = double.TryParse(slotPickUpRatioValue, out pickUpRatioResult);
                bool parseNominalVoltage = double.TryParse(slotNominalVoltageValue, out nominalVoltageResult);

                if (parsePickUpRatio && parseNominalVoltage)
                {
                    double multiplicationResult = pickUpRatioResult * nominalVoltageResult / 100.0;

                    if (multiplicationResult > 154)
                    {
                        table.ValidationRows[index].ThirdRuleResult = string.Format(Resources.digitalInput_thirdRulesNotMetTooltip, multiplicationResult.ToString("F2", CultureInfo.InvariantCulture), GetSlotName(parameterDb, index));
                        return;
                    }
                }

                // Reached when the level is 154 or less, or when either value fails to parse.
                table.ValidationRows[index].ThirdRuleResult = string.Empty;
            }
        }

        /// <summary>
        /// Supplies the slot's user-defined name for the messages, or an empty string when the
        /// names parameter is absent.
        /// </summary>
        private string GetSlotName(IParameterDB parameterDb, int index)
        {
            Parameter slotNames = parameterDb.FindParameter(DigitalInputConfigurationItemNames.SlotNamesItemName);
            if (slotNames != null)
            {
                return slotNames.GetUserValue(index);
            }
            return string.Empty;
        }
    }
}
