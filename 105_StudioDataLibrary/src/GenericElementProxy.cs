/*
 * Wraps one model element of type OwnType and exposes it as properties for a property grid. Name
 * and Description pass straight through to the element, but Name is trimmed and cut to
 * MaxNameLength when written. Path is resolved through FileSystemAdapter, with the element's name
 * as a fallback on error. The Can* flags default to allowing renaming, description edits, copy and
 * delete, while paste depends on an access check. Subclasses override these virtual members to
 * narrow the behavior.
 */
using System;
using System.ComponentModel;
using Melrovex;
using Melrovex.Globalization;
using Studio.Data.Library.Container;
using Studio.Data.Model;
using Studio.Data.Model.Exceptions;
using Studio.Logger;
using Studio.Security;
using FileSystemAdapter = Studio.Data.Library.Container.FileSystemAdapter;

namespace Studio.Data.Library
{
    /// <summary>
    /// Member attributes decide what the grid shows: Browsable(false) hides a member, and the
    /// Globalized attributes supply the category, label and description keys.
    /// </summary>
    [TypeConverter(typeof (PropertiesDeluxeTypeConverter))]
// ReSharper disable once InconsistentNaming
    public class GenericElementProxy<OwnType> : IElementProxy<OwnType>
        where OwnType : class, IElement
    {
        #region Properties

        /// <summary>
        /// The element is stored as given. FullName returns an empty string for a null element,
        /// while Name, Description and AccessLevel dereference it directly.
        /// </summary>
        public GenericElementProxy(OwnType data)
        {
            TypedData = data;
        }

        [Browsable(false)]
        public OwnType TypedData { get; private set; }

        [Browsable(false)]
        public IElement Data
        {
            get
            {
                return TypedData;
            }
        }

        [Browsable(false)]
        public string FullName
        {
            get
            {
                var data = Data;
                return data == null ? String.Empty : data.FullName;
            }
        }

        [GlobalizedCategory("Configuration")]
        [GlobalizedDisplayName("Name")]
        [GlobalizedDescription("Name")]
        public virtual string Name
        {
            get
            {
                return TypedData.Name;
            }
            // A null value throws on Trim before anything is stored.
            set
            {
                // trim name 
                var trimmedValue = value.Trim();

                // Trimming first means surrounding spaces don't count toward the limit. With the
                // default MaxNameLength of 50, a 60-character name keeps its first 50 characters;
                // AbstractFileProxy raises the limit to 255.
                if (trimmedValue.Length > MaxNameLength)
                {
                    trimmedValue = trimmedValue.Substring(0, MaxNameLength);
                }

                TypedData.Name = trimmedValue;
            }
        }

        [Browsable(false)]
        public virtual string TypeName
        {
            get
            {
                return LanguageResources.GetString("Object");
            }
        }


        [GlobalizedCategory("Configuration")]
        [GlobalizedDisplayName("Comment")]
        [GlobalizedDescription("Comment")]
        public virtual string Description
        {
            get
            {
                return TypedData.Description;
            }   
            set
            {
                TypedData.Description = value;
            }
        }
        [Browsable(false)]
        [GlobalizedCategory("GeneralInformation")]
        [GlobalizedDisplayName("AccessLevel")]
        [GlobalizedDescription("AccessLevel")]
        public virtual string AccessLevel
        {
            get
            {
                // A negative ACLevel is shown as the localized "Default Level". Otherwise the
                // number is appended, so 3 gives "Level 3".
                if (TypedData.ACLevel < 0)
                {
                    return string.Format("{0} {1}",
                                         LanguageResources.GetString("Default"),
                                         LanguageResources.GetString("Level"));
                }

                return TypedData.ACLevel >= 0
                           ? string.Format("{0} {1}", LanguageResources.GetString("Level"), TypedData.ACLevel)
                           : LanguageResources.GetString("Unknown");

            }
        }

        [GlobalizedCategory("GeneralInformation")]
        [GlobalizedDisplayName("Path")]
        [GlobalizedDescription("Path")]
        public virtual string Path
        {
            get
            {
                string fullName = string.Empty;

                // A ConsistencyException falls back silently to the element's name. Any other
                // exception is logged first and then takes the same fallback. The result stays
                // empty only when the element itself is null.
                try
                {
                    fullName = FileSystemAdapter.GetPath(TypedData);
                }
                catch (ConsistencyException)
                {
                    if (TypedData != null)
                        fullName = TypedData.Name;
                }
                catch (Exception ex)
                {
                    EventLogger.Instance.WriteException(ex);
                    if (TypedData != null)
                        fullName = TypedData.Name;
                }
                return fullName;
            }
        }

        [Browsable(false)]
        public virtual bool CanEditName
        {
            get
            {
                return true;
            }
        }

        /// <summary>
        /// Sets the upper bound the Name setter applies, so overriding it changes how much of a
        /// name is kept.
        /// </summary>
        [Browsable(false)]
        public virtual int MaxNameLength {
            get
            {
                return 50;
            }
        }

        [Browsable(false)]
        public virtual bool CanEditDescription
        {
            get
            {
                return true;
            }
        }

        [Browsable(false)]
        public virtual bool CanCopy
        {
            get
            {
                return true;
            }
        }

        /// <summary>
        /// Paste is allowed only when Studio.Security.Tools reports the element as accessible. The
        /// other Can* flags here simply return true.
        /// </summary>
        [Browsable(false)]
        public virtual bool CanPaste
        {
            get
            {
                return Studio.Security.Tools.IsElementAccessible(TypedData);
            }
        }

        [Browsable(false)]
        public virtual bool CanDelete
        {
            get
            {
                return true;
            }
        }

        #endregion
    }

}
