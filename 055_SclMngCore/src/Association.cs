/*
 * Wraps an Association element, whose parent is read back as a Server, and exposes its five
 * attributes as string properties. CreateAndAddToList builds the attribute definitions in a fixed
 * order, constructs the wrapper and places it in the caller's list. LoadAndCreateList calls it
 * once for each direct Association child of a parent XElement, after declaring the list on the
 * parent item. Duplicate deep-copies the current XElement, attributes included, and sends the copy
 * through CreateAndAddToList with createXElement set to true.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;

using NLog;

namespace SclMng.Core
{
	/// <summary>
	/// Association scl element (Association object).
	/// </summary>
	public class Association : SclElement
	{
		#region Get Value

		public string GetValue()
		{
			// XElement.Value joins the text of this element and all its descendants.
			return GetXElement().Value;
		}

		public void SetValue( string s )
		{
			// The new text is passed to SclOperation.EChange together with the element and both
			// change-set values, rather than being written to the XElement here.
			SclOperation.EChange( Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s );
		}

		#endregion


		#region Scl attributes

		/// <summary>
		/// Each property reads or writes the attribute of that name through GetAttribute and
		/// SetAttribute on the base element.
		/// </summary>
		public string SclAassociationID { get => GetAttribute( SclDef.SCL_A_associationID ); set => SetAttribute( SclDef.SCL_A_associationID, value ); }
		public string SclAkind { get => GetAttribute( SclDef.SCL_A_kind ); set => SetAttribute( SclDef.SCL_A_kind, value ); }
		public string SclAlnClass { get => GetAttribute( SclDef.SCL_A_lnClass ); set => SetAttribute( SclDef.SCL_A_lnClass, value ); }
		public string SclAlnInst { get => GetAttribute( SclDef.SCL_A_lnInst ); set => SetAttribute( SclDef.SCL_A_lnInst, value ); }
		public string SclAprefix { get => GetAttribute( SclDef.SCL_A_prefix ); set => SetAttribute( SclDef.SCL_A_prefix, value ); }

		#endregion


		#region Get Scl element || Attribute

		/// <summary>
		/// Yields null when there is no parent or the parent is not a Server.
		/// </summary>
		public Server GetServer() => GetParent() as Server;

		#endregion


		#region Duplicate

		/// <summary>
		/// Duplicate element in list
		/// </summary>
		/// <param name="sclElement">Scl where find 'Association'</param>
		/// <param name="reference">Reference item from list</param>
		/// <param name="positionReference">Position element compare to reference item from list</param>
		/// <returns></returns>
		public Association Duplicate( SclElement sclElement = null, Association reference = null, SclPosition positionReference = SclPosition.After )
		{
			Association association = null;
			// The list comes from the given element, and the copy is created under that same
			// element.
			SclElement declaredsclElement = ( sclElement == null ) ? GetParent() : sclElement;

			// Null is returned when there is neither a given element nor a parent, or when that
			// element has no Association list.
			if( declaredsclElement != null )
			{
				List< SclElement > list = declaredsclElement.GetList( SclDef.SCL_E_Association );
				
				if( list != null )
				{
					XElement x = new( GetXElement() ); // duplicate by creation of new XElement based on old one
					
					if( x != null )
					{
						association = CreateAndAddToList( declaredsclElement,
							x, list, true, reference, positionReference, null, null );
					}
				}
			}

			return association;
		}

		#endregion

		#region Constructors

		public Association(
			SclElementMng				sclMng,
			SclElement					parent,
			XElement					xelement,
			List< SclAttributeDefinition >	sclAttributeDefinition = null,
			bool						createXElement = false,
			Association					reference = null,
			SclPosition					positionReference = SclPosition.After,
			SclElement					referenceNoTyped = null )

			: base( sclMng, parent, xelement, sclAttributeDefinition,
				createXElement, ( reference != null ) ? reference : referenceNoTyped, positionReference )
		{
			// Runs after the base constructor, which receives the typed reference or else the
			// untyped one. The wrapper is then added to its parent at position 0, and OnCreated is
			// called last.
			if( parent != null )
				GetParent().AddChild( this, 0 );

			OnCreated( sclMng, parent, xelement );
		}

		public static Association CreateAndAddToList(
			SclElement					parent,
			XElement					node,
			List< SclElement >			associations = null,
			bool						createXElement = false,
			Association					reference = null,
			SclPosition					positionReference = SclPosition.After,
			SclElementMng				elementMng = null,
			SclElement					referenceNoTyped = null )
		{
			Association association = null;
			// The parent's manager takes precedence over elementMng. With neither, the method
			// returns null.
			SclElementMng mng = ( parent != null ) ? parent.GetMng() : elementMng;

			if( mng != null )
			{
				SclAttributeDefinition					att = null;
				List< SclAttributeDefinition >			lattr = new ();

				if( lattr != null )
				{
					// Definitions are built for associationID, kind, lnClass, lnInst and prefix,
					// in that order. If any Create call returns null, the method returns null at
					// once, so no object is built and no list changes.
					att = SclAttributeDefinition.Create( SclDef.SCL_A_associationID, true, null ); // [1]
					if( att == null ) return association;
					lattr.Add( att );

					att = SclAttributeDefinition.Create( SclDef.SCL_A_kind, true, null ); // [1]
					if( att == null ) return association;
					lattr.Add( att );

					att = SclAttributeDefinition.Create( SclDef.SCL_A_lnClass, true, null ); // [1]
					if( att == null ) return association;
					lattr.Add( att );

					att = SclAttributeDefinition.Create( SclDef.SCL_A_lnInst, true, null ); // [1]
					if( att == null ) return association;
					lattr.Add( att );

					att = SclAttributeDefinition.Create( SclDef.SCL_A_prefix, true, null ); // [1]
					if( att == null ) return association;
					lattr.Add( att );

					association = new Association(
						mng,
						parent,
						node,
						lattr,
						createXElement,
						reference,
						positionReference,
						referenceNoTyped );

					if( association != null )
					{
						if( associations != null )
						{
							if( reference != null )
							{
								// Example: with list [X, Y] and reference X, After gives index 1,
								// so the list becomes [X, new, Y], while Before gives [new, X, Y].
								// A reference missing from the list leaves the object unlisted but
								// still returns it.
								int index = associations.IndexOf( reference );
								if( index != -1 )
								{
									if( positionReference == SclPosition.After )
										index++;

									associations.Insert( index, association );
								}
							}
							else
							{
								// With no reference, After appends and Before inserts at index 0.
								// Any other position adds nothing to the list.
								if( positionReference == SclPosition.After )
									associations.Add( association );
								else if( positionReference == SclPosition.Before )
									associations.Insert( 0, association );
							}
						}
					}
				}
			}

			return association;
		}

		public static List< SclElement > LoadAndCreateList( XElement parentElement, SclElement parentItem )
		{
			List< SclElement > list = null;

			if( parentElement != null )
			{
				// Only direct children with the namespace-qualified Association name are read, in
				// document order.
				IEnumerable< XElement > elements = parentElement.Elements( SclDef.ns_scl + SclDef.SCL_E_Association );

				list = new List< SclElement >();

				// The last flag is false here, whereas the lists marked [0..1] in the other files
				// pass true. The list is declared even when empty. parentItem must be non-null
				// whenever parentElement is. A null parentElement yields null.
				parentItem.DeclareElement( SclDef.SCL_E_Association, list, false, false );

				foreach( XElement item in elements )
					CreateAndAddToList( parentItem, item, list );
			}

			return list;
		}

		#endregion
	}
}
