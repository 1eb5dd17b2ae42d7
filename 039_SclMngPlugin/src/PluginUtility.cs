using SclMng.Core;

namespace SclMng.Plugin
{
    /// <summary>
    /// Contains utility functions/definitions for all plugin implementation
    /// </summary>
    public class PluginUtility
    {
        /// <summary>
        /// Check if the SCL schema version of the IED lies within the given range.
        /// </summary>
        /// <param name="ied">The underlying IED.</param>
        /// <param name="v1">The minimum SCL version that shall support the schema.</param>
        /// <param name="maxVersion">The maximum SCL version that shall support the schema.</param>
        public static bool CheckSclSchemaVersion(IED ied, SclSchemaVersion v1, SclSchemaVersion maxVersion = null)
        {
            // Resolves the IED to its SCL root so both overloads apply the same version rule.
            return CheckSclSchemaVersion(ied.GetRoot(), v1, maxVersion);
        }

        /// <summary>
        /// Check if the SCL schema version of the root lies within the given range.
        /// </summary>
        /// <param name="sclroot">The underlying IED SCL root.</param>
        /// <param name="minVersion">The minimum SCL version that shall support the schema.</param>
        /// <param name="maxVersion">The maximum SCL version that shall support the schema.</param>
        public static bool CheckSclSchemaVersion(SclRoot sclroot, SclSchemaVersion minVersion, SclSchemaVersion maxVersion = null)
        {
            // The range check is delegated to IsBetween on the root's schema version; whether
            // minVersion and maxVersion are inclusive is decided there, not here.
            return ((sclroot.GetSchemaVersion().IsBetween(minVersion, maxVersion) == true) ? true : false);
        }

        /// <summary>
        /// Check if the IED range is one of the given ranges.
        /// </summary>
        /// <param name="ied">The underlying IED.</param>
        /// <param name="iedRangeTab">IED Range to check.
        /// Controls range within a subnet (publisher)
        /// Controls range within an IED as a subscriber.
        /// </param>
        public static bool CheckIedRange(IED ied, params SclDef.SCL_IED_RANGE[] iedRangeTab)
        {
            bool findRange = false;
            // With no ranges passed (empty params array) the loop never runs and the method
            // returns false, so a caller must list at least one range to get a match.
            foreach (SclDef.SCL_IED_RANGE currentIedRange in iedRangeTab)
            {
                // Equality against each listed range; the first match stops the scan, and
                // duplicates in the list change nothing.
                if ((ied.IedRange == currentIedRange))
                {
                    findRange = true;
                    break;
                }
            }
            return findRange;
        }

        /// <summary>
        /// Check if the SCL file type of the root is one of the given types.
        /// </summary>
        /// <param name="sclroot">The underlying SCL root file.</param>
        /// <param name="entityTab">SISCL file types to check ( IID, ICD, CID, SCD, etc.).
        /// SISCL file types to check ( IID, ICD, CID, SCD, etc.)
        /// </param>
        public static bool CheckIedBaseSclEntity(SclRoot sclroot, params SclDef.SCL_ENTITY[] entityTab)
        {
            bool findEntity = false;

            // An empty entityTab means no file type is accepted and the result is false.
            foreach (SclDef.SCL_ENTITY currentSclEntity in entityTab)
            {
                // The root's file type is read again on every iteration; the first equal entry
                // ends the loop.
                if ((sclroot.GetSclFileType() == currentSclEntity))
                {
                    findEntity = true;
                    break;
                }
            }

            return findEntity;
        }

        /// <summary>
        /// Check if the SCL file type of the IED root is one of the given types.
        /// </summary>
        /// <param name="ied">The IED object.</param>
        /// <param name="entityTab">SISCL file types to check ( IID, ICD, CID, SCD, etc.)</param>
        public static bool CheckIedBaseSclEntity(IED ied, params SclDef.SCL_ENTITY[] entityTab)
        {
            // Same rule as the root overload, applied to the root that owns this IED.
            return CheckIedBaseSclEntity(ied.GetRoot(), entityTab);
        }
    }
}
