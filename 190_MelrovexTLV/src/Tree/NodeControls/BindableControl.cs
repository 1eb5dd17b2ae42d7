using System;
using System.ComponentModel;
using System.Reflection;

namespace Melrovex.TLV.Tree.NodeControls
{
    /// <summary>
    /// A node control that shows the property named DataPropertyName of the node's Tag.
    /// </summary>
    public abstract class BindableControl : NodeControl
    {
        private string mDataPropertyName = string.Empty;

        [DefaultValue("")]
        public string DataPropertyName
        {
            get { return mDataPropertyName; }
            set { mDataPropertyName = value ?? string.Empty; }
        }

        [DefaultValue(false)]
        public bool EditEnabled { get; set; }

        [DefaultValue(false)]
        public bool IncrementalSearchEnabled { get; set; }

        protected virtual object GetValue(TreeNodeAdv node)
        {
            PropertyInfo property = GetPropertyInfo(node);
            if (property != null && property.CanRead)
            {
                return property.GetValue(node.Tag, null);
            }

            return null;
        }

        /// <summary>
        /// Writes the value back to the Tag, converting a string to the property's type.
        /// </summary>
        protected virtual void SetValue(TreeNodeAdv node, object value)
        {
            PropertyInfo property = GetPropertyInfo(node);
            if (property == null || !property.CanWrite)
            {
                return;
            }

            if (value != null && !property.PropertyType.IsInstanceOfType(value))
            {
                TypeConverter converter = TypeDescriptor.GetConverter(property.PropertyType);
                value = value is string && converter.CanConvertFrom(typeof(string))
                    ? converter.ConvertFromString((string)value)
                    : Convert.ChangeType(value, property.PropertyType);
            }

            property.SetValue(node.Tag, value, null);
        }

        private PropertyInfo GetPropertyInfo(TreeNodeAdv node)
        {
            if (node == null || node.Tag == null || string.IsNullOrEmpty(mDataPropertyName))
            {
                return null;
            }

            return node.Tag.GetType().GetProperty(mDataPropertyName);
        }
    }
}
