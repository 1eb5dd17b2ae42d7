using System;

namespace JaldeMex.SutContracts
{
    /// <summary>
    /// Names the counter group of a product version on the usage server.
    /// </summary>
    public class GroupSelector
    {
        public GroupSelector(Guid productCode, string productVersion, string groupName)
        {
            ProductCode = productCode;
            ProductVersion = productVersion;
            GroupName = groupName;
        }

        public Guid ProductCode { get; }

        public string ProductVersion { get; }

        public string GroupName { get; }
    }
}
