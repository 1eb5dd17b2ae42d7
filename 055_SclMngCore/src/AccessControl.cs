/*
 * Wraps an AccessControl element of an SCL document as an SclElement whose parent is read back as
 * an LDevice, and builds such wrappers from XML. LoadAndCreateList scans a parent XElement for
 * direct AccessControl children, declares one list on the parent item and sends each child through
 * CreateAndAddToList. CreateAndAddToList constructs the wrapper and places it in that list
 * relative to an optional reference. Duplicate deep-copies the element's own XElement and sends
 * the copy down the same creation path. No attribute definitions are declared, so only the
 * element's text is exposed.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;

using NLog;

namespace SclMng.Core
{
	/// <summary>
	/// AccessControl scl element (AccessControl object).
	/// </summary>
	public class AccessControl : SclElement
	{
		#region Get Value

		public string GetValue()
		{
			// XElement.Value joins the text of this element and all its descendants, so nested
			// markup comes back as one flat string.
			return GetXElement().Value;
		}

		public void SetValue( string s )
		{
			// The new text is passed to SclOperation.EChange together with the element and both
			// change-set values, rather than being written to the XElement here.
			SclOperation.EChange( Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s );
		}

		#endregion


		#region Get Scl element || Attribute

		/// <summary>
		/// Yields null when there is no parent or the parent is not an LDevice.
		/// </summary>
		public LDevice GetLDevice() => GetParent() as LDevice;

		#endregion


		#region Duplicate

		/// <summary>
		/// Duplicate element in list
		/// </summary>
		/// <param name="sclElement">Scl where find 'AccessControl'</param>
		/// <param name="reference">Reference item from list</param>
		/// <param name="positionReference">Position element compare to reference item from list</param>
		/// <returns></returns>
		public AccessControl Duplicate( SclElement sclElement = null, AccessControl reference = null, SclPosition positionReference = SclPosition.After )
		{
			AccessControl accessControl = null;
			// The list comes from the given element, and the copy is created under that same
			// element.
			SclElement declaredsclElement = ( sclElement == null ) ? GetParent() : sclElement;

			// Null is returned, and nothing is copied, when there is neither a given element nor a
			// parent, or when that element has no AccessControl list.
			if( declaredsclElement != null )
			{
				List< SclElement > list = declaredsclElement.GetList( SclDef.SCL_E_AccessControl );
				
				if( list != null )
				{
					XElement x = new( GetXElement() ); // duplicate by creation of new XElement based on old one
					
					if( x != null )
					{
						accessControl = CreateAndAddToList( declaredsclElement,
							x, list, true, reference, positionReference, null, null );
					}
				}
			}

			return accessControl;
		}

		#endregion

		#region Constructors

		public AccessControl(
			SclElementMng				sclMng,
			SclElement					parent,
			XElement					xelement,
			List< SclAttributeDefinition >	sclAttributeDefinition = null,
			bool						createXElement = false,
			AccessControl				reference = null,
			SclPosition					positionReference = SclPosition.After,
			SclElement					referenceNoTyped = null )

			: base( sclMng, parent, xelement, sclAttributeDefinition,
				createXElement, ( reference != null ) ? reference : referenceNoTyped, positionReference )
		{
			// Runs after the base constructor, which receives the typed reference or else the
			// untyped one. The wrapper is then registered as a child of its parent at position 0,
			// and OnCreated is called last.
			if( parent != null )
				GetParent().AddChild( this, 0 );

			OnCreated( sclMng, parent, xelement );
		}

		public static AccessControl CreateAndAddToList(
			SclElement					parent,
			XElement					node,
			List< SclElement >			accessControls = null,
			bool						createXElement = false,
			AccessControl				reference = null,
			SclPosition					positionReference = SclPosition.After,
			SclElementMng				elementMng = null,
			SclElement					referenceNoTyped = null )
		{
			AccessControl accessControl = null;
			// Without a parent the manager must be passed in. If both are null, nothing is created
			// and null is returned.
			SclElementMng mng = ( parent != null ) ? parent.GetMng() : elementMng;

			if( mng != null )
			{
				// AccessControl declares no attribute definitions, so an empty list goes to the
				// constructor.
				List< SclAttributeDefinition >			lattr = new ();

				if( lattr != null )
				{
					accessControl = new AccessControl(
						mng,
						parent,
						node,
						lattr,
						createXElement,
						reference,
						positionReference,
						referenceNoTyped );

					if( accessControl != null )
					{
						if( accessControls != null )
						{
							if( reference != null )
							{
								// Example: with list [A, B, C] and reference B, the index is 1.
								// After raises it to 2, giving [A, B, new, C], while Before keeps
								// 1, giving [A, new, B, C]. If the reference is not in the list,
								// the object is still returned but is left out of the list.
								int index = accessControls.IndexOf( reference );
								if( index != -1 )
								{
									if( positionReference == SclPosition.After )
										index++;

									accessControls.Insert( index, accessControl );
								}
							}
							else
							{
								// With no reference, After appends and Before puts the element
								// first. Any other position adds it to no list.
								if( positionReference == SclPosition.After )
									accessControls.Add( accessControl );
								else if( positionReference == SclPosition.Before )
									accessControls.Insert( 0, accessControl );
							}
						}
					}
				}
			}

			return accessControl;
		}

		public static List< SclElement > LoadAndCreateList( XElement parentElement, SclElement parentItem )
		{
			List< SclElement > list = null;

			if( parentElement != null )
			{
				// Only direct children with the namespace-qualified AccessControl name are read,
				// in document order.
				IEnumerable< XElement > elements = parentElement.Elements( SclDef.ns_scl + SclDef.SCL_E_AccessControl );

				// The list is created and declared even when there are no matching children, so
				// that later additions have a list to go into. parentItem must be non-null here. A
				// null parentElement skips the declaration and yields null.
				list = new List< SclElement >();

				parentItem.DeclareElement( SclDef.SCL_E_AccessControl, list, false, true ); // [0..1]

				foreach( XElement item in elements )
					CreateAndAddToList( parentItem, item, list );
			}

			return list;
		}

		#endregion
	}
}
