/*
 * Wraps an existing property descriptor so a property keeps its real name, type and value access
 * while its shown text and visibility come from a separate PropertyAttributes object. Value
 * operations (get, set, reset, reset check, serialization check) and identity (name, component
 * type, property type) go straight to the wrapped descriptor, while the display members read the
 * attributes object each time they are asked.
 */
using System;
using System.ComponentModel;

namespace Melrovex.Globalization
{
    public class PropertyDescriptorEx : PropertyDescriptor
    {
        private PropertyDescriptor mBasePropertyDescriptor;
        private PropertyAttributes mPropertyAttributes;

        /// <summary>
        /// The base call copies the wrapped descriptor's name and attributes, and both arguments
        /// must be non-null because the overrides dereference them on every call.
        /// </summary>
        public PropertyDescriptorEx(PropertyDescriptor basePropertyDescriptor, PropertyAttributes propertyAttributes) : base(basePropertyDescriptor)
        {
            mBasePropertyDescriptor = basePropertyDescriptor;
            mPropertyAttributes = propertyAttributes;
        }

        public override bool CanResetValue(object component)
        {
            return mBasePropertyDescriptor.CanResetValue(component);
        }

        public override Type ComponentType
        {
            get
            {
                return mBasePropertyDescriptor.ComponentType;
            }
        }


        /// <summary>
        /// The display members return the attributes object's values instead of the wrapped
        /// descriptor's, so the shown label, help text and grouping can differ from the declared
        /// ones.
        /// </summary>
        public override string DisplayName
        {
            get
            {
                return mPropertyAttributes.DisplayName;
            }
        }

        public override string Description
        {
            get
            {
                return mPropertyAttributes.Description;
            }
        }

        public override string Category
        {
            get
            {
                return mPropertyAttributes.Category;
            }
        }

        public override object GetValue(object component)
        {
            return mBasePropertyDescriptor.GetValue(component);
        }

        /// <summary>
        /// IsReadOnly only reports the attributes object's flag, and SetValue below still forwards
        /// to the wrapped descriptor whatever this returns.
        /// </summary>
        public override bool IsReadOnly
        {
            get
            {
                return mPropertyAttributes.IsReadOnly;
            }
        }

        public override bool IsBrowsable
        {
            get
            {
                return mPropertyAttributes.IsBrowsable;
            }
        }

        public override string Name
        {
            get
            {
                return mBasePropertyDescriptor.Name;
            }
        }

        public override Type PropertyType
        {
            get
            {
                return mBasePropertyDescriptor.PropertyType;
            }
        }

        public override void ResetValue(object component)
        {
            mBasePropertyDescriptor.ResetValue(component);
        }

        public override bool ShouldSerializeValue(object component)
        {
            return mBasePropertyDescriptor.ShouldSerializeValue(component);
        }

        public override void SetValue(object component, object value)
        {
            mBasePropertyDescriptor.SetValue(component, value);
        }
    }
}
