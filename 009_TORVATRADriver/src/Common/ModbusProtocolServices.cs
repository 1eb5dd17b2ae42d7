/*
 * Extension helpers for types and elements of the Modbus protocol: one recognizes Modbus types,
 * one marks two named types as required, and one selects model files by language.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using TORVATRA.Driver.Interface;

namespace TORVATRA.Driver.Common
{
    /// <summary>
    /// Static helpers for Modbus types.
    /// </summary>
    public static class ModbusProtocolServices
    {
        public static bool IsRelated(this IType type)
        {
            // Exact, case-sensitive comparison; a type whose Protocol is null throws here.
            return type.Protocol.Equals("Modbus");
        }

        public static bool IsRequired(this IType type)
        {
            // Only the two exact names ASettings and Services count as required; every other name
            // gives false.
            if (type.Name.Equals("ASettings"))
            {
                return true;
            }

            if (type.Name.Equals("Services"))
            {
                return true;
            }

            return false;
        }

        public static void SelectRelatedModelFiles(IElement element, List<string> selectedLanguages)
        {                      
            IType type = element as IType;

            if(type == null)
            {
                return;
            }

            foreach (IModelFile modelFile in type.ModelFiles)
            {
                // A file is selected when it is marked language-independent or when its language
                // is in the list. Files already selected are never deselected, and elements that
                // are not IType are left untouched.
                if (modelFile.Language.Equals(Commons.LANGUAGE_INDEPENDENT) || selectedLanguages.Contains(modelFile.Language))
                {
                    modelFile.Selected = true;
                }
            }
        }
    }
}
