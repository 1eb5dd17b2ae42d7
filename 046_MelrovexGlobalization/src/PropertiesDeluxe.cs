using System;
using System.ComponentModel;
using System.Reflection;
using System.Collections;

namespace Melrovex.Globalization
{

    #region PropertiesTypeConverter

    /// <summary>
    /// Custom ExpandableObjectConverter to be used with proterties
    /// which user wants to be expandable.
    /// The only difference between standard ExpandableObjectConverter
    /// and this one is that this one allows customizing properties
    /// at runtime.
    /// </summary>
    public class PropertiesDeluxeTypeConverter : ExpandableObjectConverter
    {
        /// <summary>
        /// Overriden GetProperties method ensures that properties
        /// are customized/html-token'ed appropriately if any.
        /// </summary>
        public override PropertyDescriptorCollection GetProperties(ITypeDescriptorContext context,
                                                    object value, Attribute[] attributes)
        {
            // Get the original propert collection
            PropertyDescriptorCollection originals = TypeDescriptor.GetProperties(value, attributes);

            // Create customizedProperties collection
            PropertyDescriptorCollection customizedProperties = new PropertyDescriptorCollection(null);

            // Create an ArrayList containing PropertyAttributes
            ArrayList propertyAttributesArray = new ArrayList();

            // fill the PropertyAttribute ArrayList from orginal property collection
            foreach (PropertyDescriptor originalProperty in originals)
            {
                // A property is kept only if IsBrowsable is still true after any provider has run,
                // so a provider can hide a property at browse time.
                PropertyAttributes propertyAttributes = GetPropertyAttributes(originalProperty, value);

                // Skip not browsable properties
                if (propertyAttributes.IsBrowsable)
                {
                    // Add it to the ArrayList
                    propertyAttributesArray.Add(propertyAttributes);

                    // ... and the original property description to the customizedProperties collection
                    customizedProperties.Add(new PropertyDescriptorEx(originalProperty, propertyAttributes));
                }
            }

            // Sort the PropertyAttributes ArrayList
            propertyAttributesArray.Sort();

            // Create an ArrayList containing sorted property names
            ArrayList orderedPropertyNameArray = new ArrayList();

            // fill the property name ArrayList from sorted PropertyAttribute ArrayList
            foreach (PropertyAttributes propertyAttributes in propertyAttributesArray)
            {
                // Names follow the sorted order: ascending Order, then display name compared
                // ordinally, ignoring case. Example: (1, "Zeta"), (0, "beta"), (0, "Alpha") give
                // Alpha, beta, Zeta. Sort then places these names in this order.
                orderedPropertyNameArray.Add(propertyAttributes.Name);
            }

            // Return the sorted collection
            return customizedProperties.Sort((string[])orderedPropertyNameArray.ToArray(typeof(string)));
        }

        /// <summary>
        /// Returns PropertyAttributes from given PropertyDescriptor.
        /// First examines the attributes of PropertyDescriptor in order to
        /// determine display name, Description, category, editor, converter...
        /// If PropertyAttributesProvider attribute specified as an attribute of
        /// the propert, it is invoced passing the dynamically created PropertyAttributes
        /// with default attributes loaded. Then the customizations done by PropertyAttributesProvider
        /// are not effective on the original target but in the customized property descritor created
        /// in PropertyDescriptorEx class.
        /// </summary>
        private static PropertyAttributes GetPropertyAttributes(PropertyDescriptor propertyDescriptor, object target)
        {
            // Create a new PropertyAttributes object, name is specified in the constructor
            PropertyAttributes propertyAttributes = new PropertyAttributes(propertyDescriptor.Name);

            // Each text follows this precedence: first a key from GlobalizedPropertyAttribute,
            // translated now; then text from the attributes below; then the descriptor's own
            // value. An empty string counts as absent at every level.
            string displayName = null;
            string description = null;
            string category = null;
            string descriptionKey = null;
            string displayNameKey = null;
            string categoryKey = null;

            // Attributes are matched by exact type, so subclasses are not recognized here. When
            // several set the same text, the one enumerated last wins.
            foreach (Attribute attribute in propertyDescriptor.Attributes)
            {
                // Get the attribute type
                System.Type attributeType = attribute.GetType();
                // Fill PropertyAttributes members from existing attributes of the proprety

                if (attributeType.Equals(typeof(GlobalizedDisplayNameAttribute)))
                {
                    // Reading the property translates now, using the language current at this
                    // call.
                    displayName = ((GlobalizedDisplayNameAttribute)attribute).DisplayName;
                }
                else if (attributeType.Equals(typeof(GlobalizedDescriptionAttribute)))
                {
                    description = ((GlobalizedDescriptionAttribute)attribute).Description;
                }
                else if (attributeType.Equals(typeof(GlobalizedCategoryAttribute)))
                {
                    category = ((GlobalizedCategoryAttribute)attribute).Category;
                }
                else if (attributeType.Equals(typeof(System.ComponentModel.DisplayNameAttribute)))
                {
                    displayName = ((System.ComponentModel.DisplayNameAttribute)attribute).DisplayName;
                }
                else if (attributeType.Equals(typeof(GlobalizedPropertyAttribute)))
                {
                    GlobalizedPropertyAttribute globalizedPropertyAttribute = attribute as GlobalizedPropertyAttribute;
                    displayNameKey = globalizedPropertyAttribute.DisplayNameId;
                    descriptionKey = globalizedPropertyAttribute.DescriptionId;
                    categoryKey = globalizedPropertyAttribute.CategoryId;
                }
                else if (attributeType.Equals(typeof(PropertyOrderAttribute)))
                {
                    // Order stays 0 when the attribute is absent.
                    propertyAttributes.Order = ((PropertyOrderAttribute)attribute).Order;
                }
            }
            if (String.IsNullOrEmpty(displayNameKey))
            {
                if (String.IsNullOrEmpty(displayName))
                {
                    propertyAttributes.DisplayName = propertyDescriptor.DisplayName;
                }
                else
                {
                    propertyAttributes.DisplayName = displayName;
                }
            }
            else
            {
                // A key with no translation shows as the key itself.
                propertyAttributes.DisplayName = LanguageResources.GetString(displayNameKey);
            }
            if (String.IsNullOrEmpty(descriptionKey))
            {
                if (String.IsNullOrEmpty(description))
                {
                    propertyAttributes.Description = propertyDescriptor.Description;
                }
                else
                {
                    propertyAttributes.Description = description;
                }
            }
            else
            {
                propertyAttributes.Description = LanguageResources.GetString(descriptionKey);
            }
            if (String.IsNullOrEmpty(categoryKey))
            {
                if (String.IsNullOrEmpty(category))
                {
                    propertyAttributes.Category = propertyDescriptor.Category;
                }
                else
                {
                    propertyAttributes.Category = category;
                }
            }
            else
            {
                propertyAttributes.Category = LanguageResources.GetString(categoryKey);
            }

            // Copied after the texts so a provider sees complete defaults.
            propertyAttributes.IsReadOnly = propertyDescriptor.IsReadOnly;
            propertyAttributes.IsBrowsable = propertyDescriptor.IsBrowsable;

            // After loading the default property attributes from the
            // origianl property description, see if there is any
            // PropertyAttributesProvider attribute defined, if exists
            // use it to customize this property's attributes.
            PropertyAttributesProviderAttribute providerAttrib = (PropertyAttributesProviderAttribute)
                                            propertyDescriptor.Attributes[typeof(PropertyAttributesProviderAttribute)];
            // The provider runs last and may overwrite any field, including IsBrowsable and Order,
            // which GetProperties uses afterwards.
            if (providerAttrib != null)
            {
                // try to get the provider
                MethodInfo provider = providerAttrib.GetPropertyAttributesProvider(target);
                if (provider != null)
                {
                    // invoce it, passing dynalically generated
                    // PropertyAttributes created above as the argument.
                    provider.Invoke(target, new Object[] { propertyAttributes });
                }
            }

            return propertyAttributes;
        }
    }

    #endregion

    #region PropertyAttributes

    /// <summary>
    /// Holds property attributes. Used by PropertyTypeConverter class.
    /// This class is also designed to be used with PropertyAttributesProvider
    /// delegate to customize/token properties at runtime/browse-time.
    /// </summary>
    public class PropertyAttributes : IComparable
    {
        private string mName;
        private bool mIsBrowsable;
        private bool mIsReadOnly;
        private string mDisplayName;
        private string mDescription;
        private string mCategory;
        private int mOrder;

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="name">Name of the propert the PropertyAttributes object is requested.</param>
        public PropertyAttributes(string name)
        {
            // Name is fixed here. Every other field starts at false, null or 0 until
            // GetPropertyAttributes fills it.
            mName = name;
        }

        /// <summary>
        /// Name of the property. (Readonly)
        /// </summary>
        public string Name
        {
            get { return mName; }
        }

        /// <summary>
        /// Wheter the property should or should not be shown to the user.
        /// Default value is whether the property is to be displayed at design time.
        /// </summary>
        public bool IsBrowsable
        {
            get { return mIsBrowsable; }
            set { mIsBrowsable = value; }
        }

        /// <summary>
        /// Wheter the property is read only or able to be modified.
        /// Default value is whether it is readonly.
        /// </summary>
        public bool IsReadOnly
        {
            get { return mIsReadOnly; }
            set { mIsReadOnly = value; }
        }

        /// <summary>
        /// Display name of the property.
        /// Default value is display name.
        /// </summary>
        public string DisplayName
        {
            get { return mDisplayName; }
            set { mDisplayName = value; }
        }

        /// <summary>
        /// Description of the property.
        /// Default value is description.
        /// </summary>
        public string Description
        {
            get { return mDescription; }
            set { mDescription = value; }
        }

        /// <summary>
        /// Category of the property.
        /// Default value is category.
        /// </summary>
        public string Category
        {
            get { return mCategory; }
            set { mCategory = value; }
        }

        /// <summary>
        /// Order of item in parent object.
        /// Default value is 0.
        /// </summary>
        public int Order
        {
            get { return mOrder; }
            set { mOrder = value; }
        }

        /// <summary>
        /// Compares the object with other PropertyAttributes object.
        /// </summary>
        public int CompareTo(object obj)
        {
            // Throws InvalidCastException for an object of another type. Lower Order sorts first.
            // Ties are broken by display name, ordinal and case-insensitive, with null sorting
            // before any text.
            PropertyAttributes rhs = (PropertyAttributes)obj;

            if( mOrder == rhs.mOrder )
                return String.Compare( mDisplayName, rhs.mDisplayName, 
                    StringComparison.OrdinalIgnoreCase);
            else if( mOrder < rhs.mOrder )
                return -1;
            else
                return 1;
        }

        /// <summary>
        /// Determines whether the object is equal to another PropertyAttributes object.
        /// </summary>
        public override bool Equals(object obj)
        {
            if (obj is PropertyAttributes == false)
                return false;
            
            // Equal means the same Order and the same display name ignoring case. Name is not
            // compared.
            return (CompareTo(obj) == 0);
        }

        /// <summary>
        /// Returns hashcode of the m_Order.
        /// </summary>
        public override int GetHashCode()
        {
            // Order alone is enough for the hash, since equal objects always share Order.
            return mOrder;
        }

        public static bool operator==(PropertyAttributes prop1, PropertyAttributes prop2)
        {
            // The operators follow Equals and CompareTo, so they compare by Order and display
            // name.
            if (object.ReferenceEquals(prop1, null))
                return object.ReferenceEquals(prop2, null);
            return prop1.Equals(prop2);
        }

        public static bool operator!=(PropertyAttributes prop1, PropertyAttributes prop2)
        {
            return !(prop1 == prop2);
        }

        public static bool operator<(PropertyAttributes prop1, PropertyAttributes prop2)
        {
            return prop1.CompareTo(prop2) < 0;
        }

        public static bool operator>(PropertyAttributes prop1, PropertyAttributes prop2)
        {
            return prop1.CompareTo(prop2) > 0;
        }
    }

    #endregion
}
