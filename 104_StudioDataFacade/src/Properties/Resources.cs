namespace Studio.Data.Facade.Properties
{
    using System.Drawing;
    using System.Globalization;
    using System.Resources;

    /// <summary>
    /// The part's resources, read from Properties/Resources.resx: the database conversion
    /// descriptors (DBConv_&lt;from version&gt;_&lt;to version&gt;, XML) and the print header logo.
    /// </summary>
    internal class Resources
    {
        private static ResourceManager resourceMan;

        internal static ResourceManager ResourceManager
        {
            get
            {
                if (resourceMan == null)
                {
                    resourceMan = new ResourceManager("Studio.Data.Facade.Properties.Resources", typeof(Resources).Assembly);
                }
                return resourceMan;
            }
        }

        internal static CultureInfo Culture { get; set; }

        internal static Bitmap fennoza
        {
            get { return (Bitmap)ResourceManager.GetObject("fennoza", Culture); }
        }

        internal static string DBConv_11_10_3_1_11_10_5_1
        {
            get { return ResourceManager.GetString("DBConv_11_10_3_1_11_10_5_1", Culture); }
        }

        internal static string DBConv_11_10_3_1_11_12_30_1
        {
            get { return ResourceManager.GetString("DBConv_11_10_3_1_11_12_30_1", Culture); }
        }

        internal static string DBConv_11_10_3_1_13_3_21_1
        {
            get { return ResourceManager.GetString("DBConv_11_10_3_1_13_3_21_1", Culture); }
        }

        internal static string DBConv_11_10_3_1_13_9_30_1
        {
            get { return ResourceManager.GetString("DBConv_11_10_3_1_13_9_30_1", Culture); }
        }

        internal static string DBConv_11_10_3_1_14_3_25_1
        {
            get { return ResourceManager.GetString("DBConv_11_10_3_1_14_3_25_1", Culture); }
        }

        internal static string DBConv_11_10_3_1_14_8_1_1
        {
            get { return ResourceManager.GetString("DBConv_11_10_3_1_14_8_1_1", Culture); }
        }

        internal static string DBConv_11_10_3_1_16_5_30_1
        {
            get { return ResourceManager.GetString("DBConv_11_10_3_1_16_5_30_1", Culture); }
        }

        internal static string DBConv_11_10_3_1_18_11_7_1
        {
            get { return ResourceManager.GetString("DBConv_11_10_3_1_18_11_7_1", Culture); }
        }

        internal static string DBConv_11_10_3_1_18_3_5_1
        {
            get { return ResourceManager.GetString("DBConv_11_10_3_1_18_3_5_1", Culture); }
        }

        internal static string DBConv_11_10_3_1_19_1_10_1
        {
            get { return ResourceManager.GetString("DBConv_11_10_3_1_19_1_10_1", Culture); }
        }

        internal static string DBConv_11_10_5_1_11_12_30_1
        {
            get { return ResourceManager.GetString("DBConv_11_10_5_1_11_12_30_1", Culture); }
        }

        internal static string DBConv_11_10_5_1_12_7_16_1
        {
            get { return ResourceManager.GetString("DBConv_11_10_5_1_12_7_16_1", Culture); }
        }

        internal static string DBConv_11_10_5_1_13_3_21_1
        {
            get { return ResourceManager.GetString("DBConv_11_10_5_1_13_3_21_1", Culture); }
        }

        internal static string DBConv_11_10_5_1_13_9_30_1
        {
            get { return ResourceManager.GetString("DBConv_11_10_5_1_13_9_30_1", Culture); }
        }

        internal static string DBConv_11_10_5_1_14_3_25_1
        {
            get { return ResourceManager.GetString("DBConv_11_10_5_1_14_3_25_1", Culture); }
        }

        internal static string DBConv_11_10_5_1_14_8_1_1
        {
            get { return ResourceManager.GetString("DBConv_11_10_5_1_14_8_1_1", Culture); }
        }

        internal static string DBConv_11_10_5_1_16_5_30_1
        {
            get { return ResourceManager.GetString("DBConv_11_10_5_1_16_5_30_1", Culture); }
        }

        internal static string DBConv_11_10_5_1_18_11_7_1
        {
            get { return ResourceManager.GetString("DBConv_11_10_5_1_18_11_7_1", Culture); }
        }

        internal static string DBConv_11_10_5_1_18_3_5_1
        {
            get { return ResourceManager.GetString("DBConv_11_10_5_1_18_3_5_1", Culture); }
        }

        internal static string DBConv_11_10_5_1_19_1_10_1
        {
            get { return ResourceManager.GetString("DBConv_11_10_5_1_19_1_10_1", Culture); }
        }

        internal static string DBConv_11_12_30_1_12_7_16_1
        {
            get { return ResourceManager.GetString("DBConv_11_12_30_1_12_7_16_1", Culture); }
        }

        internal static string DBConv_11_12_30_1_13_3_21_1
        {
            get { return ResourceManager.GetString("DBConv_11_12_30_1_13_3_21_1", Culture); }
        }

        internal static string DBConv_11_12_30_1_13_9_30_1
        {
            get { return ResourceManager.GetString("DBConv_11_12_30_1_13_9_30_1", Culture); }
        }

        internal static string DBConv_11_12_30_1_14_3_25_1
        {
            get { return ResourceManager.GetString("DBConv_11_12_30_1_14_3_25_1", Culture); }
        }

        internal static string DBConv_11_12_30_1_14_8_1_1
        {
            get { return ResourceManager.GetString("DBConv_11_12_30_1_14_8_1_1", Culture); }
        }

        internal static string DBConv_11_12_30_1_16_5_30_1
        {
            get { return ResourceManager.GetString("DBConv_11_12_30_1_16_5_30_1", Culture); }
        }

        internal static string DBConv_11_12_30_1_18_11_7_1
        {
            get { return ResourceManager.GetString("DBConv_11_12_30_1_18_11_7_1", Culture); }
        }

        internal static string DBConv_11_12_30_1_18_3_5_1
        {
            get { return ResourceManager.GetString("DBConv_11_12_30_1_18_3_5_1", Culture); }
        }

        internal static string DBConv_11_12_30_1_19_1_10_1
        {
            get { return ResourceManager.GetString("DBConv_11_12_30_1_19_1_10_1", Culture); }
        }

        internal static string DBConv_12_7_16_1_13_3_21_1
        {
            get { return ResourceManager.GetString("DBConv_12_7_16_1_13_3_21_1", Culture); }
        }

        internal static string DBConv_12_7_16_1_13_9_30_1
        {
            get { return ResourceManager.GetString("DBConv_12_7_16_1_13_9_30_1", Culture); }
        }

        internal static string DBConv_12_7_16_1_14_3_25_1
        {
            get { return ResourceManager.GetString("DBConv_12_7_16_1_14_3_25_1", Culture); }
        }

        internal static string DBConv_12_7_16_1_14_8_1_1
        {
            get { return ResourceManager.GetString("DBConv_12_7_16_1_14_8_1_1", Culture); }
        }

        internal static string DBConv_12_7_16_1_16_5_30_1
        {
            get { return ResourceManager.GetString("DBConv_12_7_16_1_16_5_30_1", Culture); }
        }

        internal static string DBConv_12_7_16_1_18_11_7_1
        {
            get { return ResourceManager.GetString("DBConv_12_7_16_1_18_11_7_1", Culture); }
        }

        internal static string DBConv_12_7_16_1_18_3_5_1
        {
            get { return ResourceManager.GetString("DBConv_12_7_16_1_18_3_5_1", Culture); }
        }

        internal static string DBConv_12_7_16_1_19_1_10_1
        {
            get { return ResourceManager.GetString("DBConv_12_7_16_1_19_1_10_1", Culture); }
        }

        internal static string DBConv_13_3_21_1_13_9_30_1
        {
            get { return ResourceManager.GetString("DBConv_13_3_21_1_13_9_30_1", Culture); }
        }

        internal static string DBConv_13_3_21_1_14_3_25_1
        {
            get { return ResourceManager.GetString("DBConv_13_3_21_1_14_3_25_1", Culture); }
        }

        internal static string DBConv_13_3_21_1_14_8_1_1
        {
            get { return ResourceManager.GetString("DBConv_13_3_21_1_14_8_1_1", Culture); }
        }

        internal static string DBConv_13_3_21_1_16_5_30_1
        {
            get { return ResourceManager.GetString("DBConv_13_3_21_1_16_5_30_1", Culture); }
        }

        internal static string DBConv_13_3_21_1_18_11_7_1
        {
            get { return ResourceManager.GetString("DBConv_13_3_21_1_18_11_7_1", Culture); }
        }

        internal static string DBConv_13_3_21_1_18_3_5_1
        {
            get { return ResourceManager.GetString("DBConv_13_3_21_1_18_3_5_1", Culture); }
        }

        internal static string DBConv_13_3_21_1_19_1_10_1
        {
            get { return ResourceManager.GetString("DBConv_13_3_21_1_19_1_10_1", Culture); }
        }

        internal static string DBConv_13_9_30_1_14_3_25_1
        {
            get { return ResourceManager.GetString("DBConv_13_9_30_1_14_3_25_1", Culture); }
        }

        internal static string DBConv_13_9_30_1_14_8_1_1
        {
            get { return ResourceManager.GetString("DBConv_13_9_30_1_14_8_1_1", Culture); }
        }

        internal static string DBConv_13_9_30_1_16_5_30_1
        {
            get { return ResourceManager.GetString("DBConv_13_9_30_1_16_5_30_1", Culture); }
        }

        internal static string DBConv_13_9_30_1_18_11_7_1
        {
            get { return ResourceManager.GetString("DBConv_13_9_30_1_18_11_7_1", Culture); }
        }

        internal static string DBConv_13_9_30_1_18_3_5_1
        {
            get { return ResourceManager.GetString("DBConv_13_9_30_1_18_3_5_1", Culture); }
        }

        internal static string DBConv_13_9_30_1_19_1_10_1
        {
            get { return ResourceManager.GetString("DBConv_13_9_30_1_19_1_10_1", Culture); }
        }

        internal static string DBConv_14_3_25_1_14_8_1_1
        {
            get { return ResourceManager.GetString("DBConv_14_3_25_1_14_8_1_1", Culture); }
        }

        internal static string DBConv_14_3_25_1_16_5_30_1
        {
            get { return ResourceManager.GetString("DBConv_14_3_25_1_16_5_30_1", Culture); }
        }

        internal static string DBConv_14_3_25_1_18_11_7_1
        {
            get { return ResourceManager.GetString("DBConv_14_3_25_1_18_11_7_1", Culture); }
        }

        internal static string DBConv_14_3_25_1_18_3_5_1
        {
            get { return ResourceManager.GetString("DBConv_14_3_25_1_18_3_5_1", Culture); }
        }

        internal static string DBConv_14_3_25_1_19_1_10_1
        {
            get { return ResourceManager.GetString("DBConv_14_3_25_1_19_1_10_1", Culture); }
        }

        internal static string DBConv_14_8_1_1_16_5_30_1
        {
            get { return ResourceManager.GetString("DBConv_14_8_1_1_16_5_30_1", Culture); }
        }

        internal static string DBConv_14_8_1_1_18_11_7_1
        {
            get { return ResourceManager.GetString("DBConv_14_8_1_1_18_11_7_1", Culture); }
        }

        internal static string DBConv_14_8_1_1_18_3_5_1
        {
            get { return ResourceManager.GetString("DBConv_14_8_1_1_18_3_5_1", Culture); }
        }

        internal static string DBConv_14_8_1_1_19_1_10_1
        {
            get { return ResourceManager.GetString("DBConv_14_8_1_1_19_1_10_1", Culture); }
        }

        internal static string DBConv_16_5_30_1_18_11_7_1
        {
            get { return ResourceManager.GetString("DBConv_16_5_30_1_18_11_7_1", Culture); }
        }

        internal static string DBConv_16_5_30_1_18_3_5_1
        {
            get { return ResourceManager.GetString("DBConv_16_5_30_1_18_3_5_1", Culture); }
        }

        internal static string DBConv_16_5_30_1_19_1_10_1
        {
            get { return ResourceManager.GetString("DBConv_16_5_30_1_19_1_10_1", Culture); }
        }

        internal static string DBConv_18_11_7_1_19_1_10_1
        {
            get { return ResourceManager.GetString("DBConv_18_11_7_1_19_1_10_1", Culture); }
        }

        internal static string DBConv_18_3_5_1_18_11_7_1
        {
            get { return ResourceManager.GetString("DBConv_18_3_5_1_18_11_7_1", Culture); }
        }

        internal static string DBConv_18_3_5_1_19_1_10_1
        {
            get { return ResourceManager.GetString("DBConv_18_3_5_1_19_1_10_1", Culture); }
        }

        internal static string DBConv_19_11_27_1_22_11_21_1
        {
            get { return ResourceManager.GetString("DBConv_19_11_27_1_22_11_21_1", Culture); }
        }

        internal static string DBConv_19_1_10_1_19_3_6_1
        {
            get { return ResourceManager.GetString("DBConv_19_1_10_1_19_3_6_1", Culture); }
        }

        internal static string DBConv_19_3_6_1_19_8_22_1
        {
            get { return ResourceManager.GetString("DBConv_19_3_6_1_19_8_22_1", Culture); }
        }

        internal static string DBConv_19_8_22_1_19_11_27_1
        {
            get { return ResourceManager.GetString("DBConv_19_8_22_1_19_11_27_1", Culture); }
        }

        internal static string DBConv_22_11_21_1_22_11_30_1
        {
            get { return ResourceManager.GetString("DBConv_22_11_21_1_22_11_30_1", Culture); }
        }

        internal static string DBConv_3_0_802_1901_11_10_3_1
        {
            get { return ResourceManager.GetString("DBConv_3_0_802_1901_11_10_3_1", Culture); }
        }

        internal static string DBConv_3_0_802_1901_11_10_5_1
        {
            get { return ResourceManager.GetString("DBConv_3_0_802_1901_11_10_5_1", Culture); }
        }

        internal static string DBConv_3_0_802_1901_11_12_30_1
        {
            get { return ResourceManager.GetString("DBConv_3_0_802_1901_11_12_30_1", Culture); }
        }

        internal static string DBConv_3_0_802_1901_12_7_16_1
        {
            get { return ResourceManager.GetString("DBConv_3_0_802_1901_12_7_16_1", Culture); }
        }

        internal static string DBConv_3_0_802_1901_13_3_21_1
        {
            get { return ResourceManager.GetString("DBConv_3_0_802_1901_13_3_21_1", Culture); }
        }

        internal static string DBConv_3_0_802_1901_13_9_30_1
        {
            get { return ResourceManager.GetString("DBConv_3_0_802_1901_13_9_30_1", Culture); }
        }

        internal static string DBConv_3_0_802_1901_14_3_25_1
        {
            get { return ResourceManager.GetString("DBConv_3_0_802_1901_14_3_25_1", Culture); }
        }

        internal static string DBConv_3_0_802_1901_14_8_1_1
        {
            get { return ResourceManager.GetString("DBConv_3_0_802_1901_14_8_1_1", Culture); }
        }

        internal static string DBConv_3_0_802_1901_16_5_30_1
        {
            get { return ResourceManager.GetString("DBConv_3_0_802_1901_16_5_30_1", Culture); }
        }

        internal static string DBConv_3_0_802_1901_18_11_7_1
        {
            get { return ResourceManager.GetString("DBConv_3_0_802_1901_18_11_7_1", Culture); }
        }

        internal static string DBConv_3_0_802_1901_18_3_5_1
        {
            get { return ResourceManager.GetString("DBConv_3_0_802_1901_18_3_5_1", Culture); }
        }

        internal static string DBConv_3_0_802_1901_19_1_10_1
        {
            get { return ResourceManager.GetString("DBConv_3_0_802_1901_19_1_10_1", Culture); }
        }

        internal static string DBConv_3_0_802_1901_3_1_811_2601
        {
            get { return ResourceManager.GetString("DBConv_3_0_802_1901_3_1_811_2601", Culture); }
        }

        internal static string DBConv_3_1_807_0201_11_10_3_1
        {
            get { return ResourceManager.GetString("DBConv_3_1_807_0201_11_10_3_1", Culture); }
        }

        internal static string DBConv_3_1_807_0201_11_10_5_1
        {
            get { return ResourceManager.GetString("DBConv_3_1_807_0201_11_10_5_1", Culture); }
        }

        internal static string DBConv_3_1_807_0201_11_12_30_1
        {
            get { return ResourceManager.GetString("DBConv_3_1_807_0201_11_12_30_1", Culture); }
        }

        internal static string DBConv_3_1_807_0201_12_7_16_1
        {
            get { return ResourceManager.GetString("DBConv_3_1_807_0201_12_7_16_1", Culture); }
        }

        internal static string DBConv_3_1_807_0201_13_3_21_1
        {
            get { return ResourceManager.GetString("DBConv_3_1_807_0201_13_3_21_1", Culture); }
        }

        internal static string DBConv_3_1_807_0201_13_9_30_1
        {
            get { return ResourceManager.GetString("DBConv_3_1_807_0201_13_9_30_1", Culture); }
        }

        internal static string DBConv_3_1_807_0201_14_3_25_1
        {
            get { return ResourceManager.GetString("DBConv_3_1_807_0201_14_3_25_1", Culture); }
        }

        internal static string DBConv_3_1_807_0201_14_8_1_1
        {
            get { return ResourceManager.GetString("DBConv_3_1_807_0201_14_8_1_1", Culture); }
        }

        internal static string DBConv_3_1_807_0201_16_5_30_1
        {
            get { return ResourceManager.GetString("DBConv_3_1_807_0201_16_5_30_1", Culture); }
        }

        internal static string DBConv_3_1_807_0201_18_11_7_1
        {
            get { return ResourceManager.GetString("DBConv_3_1_807_0201_18_11_7_1", Culture); }
        }

        internal static string DBConv_3_1_807_0201_18_3_5_1
        {
            get { return ResourceManager.GetString("DBConv_3_1_807_0201_18_3_5_1", Culture); }
        }

        internal static string DBConv_3_1_807_0201_19_1_10_1
        {
            get { return ResourceManager.GetString("DBConv_3_1_807_0201_19_1_10_1", Culture); }
        }

        internal static string DBConv_3_1_807_0201_3_1_811_2601
        {
            get { return ResourceManager.GetString("DBConv_3_1_807_0201_3_1_811_2601", Culture); }
        }

        internal static string DBConv_3_1_808_2702_11_10_3_1
        {
            get { return ResourceManager.GetString("DBConv_3_1_808_2702_11_10_3_1", Culture); }
        }

        internal static string DBConv_3_1_808_2702_11_10_5_1
        {
            get { return ResourceManager.GetString("DBConv_3_1_808_2702_11_10_5_1", Culture); }
        }

        internal static string DBConv_3_1_808_2702_11_12_30_1
        {
            get { return ResourceManager.GetString("DBConv_3_1_808_2702_11_12_30_1", Culture); }
        }

        internal static string DBConv_3_1_808_2702_12_7_16_1
        {
            get { return ResourceManager.GetString("DBConv_3_1_808_2702_12_7_16_1", Culture); }
        }

        internal static string DBConv_3_1_808_2702_13_3_21_1
        {
            get { return ResourceManager.GetString("DBConv_3_1_808_2702_13_3_21_1", Culture); }
        }

        internal static string DBConv_3_1_808_2702_13_9_30_1
        {
            get { return ResourceManager.GetString("DBConv_3_1_808_2702_13_9_30_1", Culture); }
        }

        internal static string DBConv_3_1_808_2702_14_3_25_1
        {
            get { return ResourceManager.GetString("DBConv_3_1_808_2702_14_3_25_1", Culture); }
        }

        internal static string DBConv_3_1_808_2702_14_8_1_1
        {
            get { return ResourceManager.GetString("DBConv_3_1_808_2702_14_8_1_1", Culture); }
        }

        internal static string DBConv_3_1_808_2702_16_5_30_1
        {
            get { return ResourceManager.GetString("DBConv_3_1_808_2702_16_5_30_1", Culture); }
        }

        internal static string DBConv_3_1_808_2702_18_11_7_1
        {
            get { return ResourceManager.GetString("DBConv_3_1_808_2702_18_11_7_1", Culture); }
        }

        internal static string DBConv_3_1_808_2702_18_3_5_1
        {
            get { return ResourceManager.GetString("DBConv_3_1_808_2702_18_3_5_1", Culture); }
        }

        internal static string DBConv_3_1_808_2702_19_1_10_1
        {
            get { return ResourceManager.GetString("DBConv_3_1_808_2702_19_1_10_1", Culture); }
        }

        internal static string DBConv_3_1_808_2702_3_1_811_2601
        {
            get { return ResourceManager.GetString("DBConv_3_1_808_2702_3_1_811_2601", Culture); }
        }

        internal static string DBConv_3_1_811_2601_11_10_3_1
        {
            get { return ResourceManager.GetString("DBConv_3_1_811_2601_11_10_3_1", Culture); }
        }

        internal static string DBConv_3_1_811_2601_11_10_5_1
        {
            get { return ResourceManager.GetString("DBConv_3_1_811_2601_11_10_5_1", Culture); }
        }

        internal static string DBConv_3_1_811_2601_11_12_30_1
        {
            get { return ResourceManager.GetString("DBConv_3_1_811_2601_11_12_30_1", Culture); }
        }

        internal static string DBConv_3_1_811_2601_12_7_16_1
        {
            get { return ResourceManager.GetString("DBConv_3_1_811_2601_12_7_16_1", Culture); }
        }

        internal static string DBConv_3_1_811_2601_13_3_21_1
        {
            get { return ResourceManager.GetString("DBConv_3_1_811_2601_13_3_21_1", Culture); }
        }

        internal static string DBConv_3_1_811_2601_13_9_30_1
        {
            get { return ResourceManager.GetString("DBConv_3_1_811_2601_13_9_30_1", Culture); }
        }

        internal static string DBConv_3_1_811_2601_14_3_25_1
        {
            get { return ResourceManager.GetString("DBConv_3_1_811_2601_14_3_25_1", Culture); }
        }

        internal static string DBConv_3_1_811_2601_14_8_1_1
        {
            get { return ResourceManager.GetString("DBConv_3_1_811_2601_14_8_1_1", Culture); }
        }

        internal static string DBConv_3_1_811_2601_16_5_30_1
        {
            get { return ResourceManager.GetString("DBConv_3_1_811_2601_16_5_30_1", Culture); }
        }

        internal static string DBConv_3_1_811_2601_18_11_7_1
        {
            get { return ResourceManager.GetString("DBConv_3_1_811_2601_18_11_7_1", Culture); }
        }

        internal static string DBConv_3_1_811_2601_18_3_5_1
        {
            get { return ResourceManager.GetString("DBConv_3_1_811_2601_18_3_5_1", Culture); }
        }

        internal static string DBConv_3_1_811_2601_19_1_10_1
        {
            get { return ResourceManager.GetString("DBConv_3_1_811_2601_19_1_10_1", Culture); }
        }
    }
}
