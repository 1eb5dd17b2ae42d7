/*
 * Event data for the progress of an update check that goes product by product: the current
 * product's position, the total number of products, and that product's name and version. The
 * constructor sets every value once through private setters, and the public properties only read
 * them.
 */
using System;

namespace JaldeMex.SoftwareUpdate
{
    public class ProgressCheckForUpdatesEventArgs : EventArgs
    {
        private int currentProductNumber;
        private int totalNumberOfProducts;
        /// <summary>
        /// Name and version are passed through unchanged and may be null.
        /// </summary>
        private string productDisplayName;
        private string productVersion;

        /// <summary>
        /// Values are stored as given, with no range check, so nothing ties CurrentProductNumber to
        /// TotalNumberOfProducts or rejects zero or negative counts.
        /// </summary>
        public ProgressCheckForUpdatesEventArgs(int currentProductNumber, int totalNumberOfProducts, string productDisplayName, string productVersion)
        {
            SetCurrentProductNumber(currentProductNumber);
            SetTotalNumberOfProducts(totalNumberOfProducts);
            SetProductDisplayName(productDisplayName);
            SetProductVersion(productVersion);
        }
        public int CurrentProductNumber
        {
            get
            {
                return currentProductNumber;
            }
        }

        private void SetCurrentProductNumber(int value)
        {
            currentProductNumber = value;
        }
        public int TotalNumberOfProducts
        {
            get
            {
                return totalNumberOfProducts;
            }
        }

        private void SetTotalNumberOfProducts(int value)
        {
            totalNumberOfProducts = value;
        }
        public string ProductDisplayName
        {
            get
            {
                return productDisplayName;
            }
        }

        private void SetProductDisplayName(string value)
        {
            productDisplayName = value;
        }
        public string ProductVersion
        {
            get
            {
                return productVersion;
            }
        }

        private void SetProductVersion(string value)
        {
            productVersion = value;
        }
    }
}
