/*
 * Wraps a BitRate element, whose parent is read back as a SubNetwork, and exposes its multiplier,
 * unit and value attributes as strings. CreateAndAddToList builds the three attribute definitions,
 * constructs the wrapper and places it in a caller-supplied list, either relative to a reference
 * or at an end. LoadAndCreateList declares one list on the parent item and fills it from the
 * matching direct children of a parent XElement. Duplicate deep-copies the current XElement and
 * runs the copy through the same creation path.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;

using NLog;

namespace SclMng.Core
{
	/// <summary>
	/// BitRate scl element (BitRate object).
	/// </summary>
	public class BitRate : SclElement
	{
		#region Get Value

		public string GetValue()
		{
			// XElement.Value joins this element's text with that of all its descendants.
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
		/// All three properties are plain strings, so the value is not parsed as a number here.
		/// Reads and writes go through GetAttribute and SetAttribute by attribute name.
		/// </summary>
		public string SclAmultiplier { get => GetAttribute( SclDef.SCL_A_multiplier ); set => SetAttribute( SclDef.SCL_A_multiplier, value ); }
		public string SclAunit { get => GetAttribute( SclDef.SCL_A_unit ); set => SetAttribute( SclDef.SCL_A_unit, value ); }
		public string SclAvalue { get => GetAttribute( SclDef.SCL_A_value ); set => SetAttribute( SclDef.SCL_A_value, value ); }

		#endregion


		#region Get Scl element || Attribute

		/// <summary>
		/// Yields null when there is no parent or the parent is not a SubNetwork.
		/// </summary>
		public SubNetwork GetSubNetwork() => GetParent() as SubNetwork;

		#endregion


		#region Duplicate

		/// <summary>
		/// Duplicate element in list
		/// </summary>
		/// <param name="sclElement">Scl where find 'BitRate'</param>
		/// <param name="reference">Reference item from list</param>
		/// <param name="positionReference">Position element compare to reference item from list</param>
		/// <returns></returns>
		public BitRate Duplicate( SclElement sclElement = null, BitRate reference = null, SclPosition positionReference = SclPosition.After )
		{
			BitRate bitRate = null;
			// The list comes from the given element, and the copy is created under that same
			// element.
			SclElement declaredsclElement = ( sclElement == null ) ? GetParent() : sclElement;

			// Null is returned when there is neither a given element nor a parent, or when that
			// element has no BitRate list.
			if( declaredsclElement != null )
			{
				List< SclElement > list = declaredsclElement.GetList( SclDef.SCL_E_BitRate );
				
				if( list != null )
				{
					XElement x = new( GetXElement() ); // duplicate by creation of new XElement based on old one
					
					if( x != null )
					{
						bitRate = CreateAndAddToList( declaredsclElement,
							x, list, true, reference, positionReference, null, null );
					}
				}
			}

			return bitRate;
		}

		#endregion

		#region Constructors

		public BitRate(
			SclElementMng				sclMng,
			SclElement					parent,
			XElement					xelement,
			List< SclAttributeDefinition >	sclAttributeDefinition = null,
			bool						createXElement = false,
			BitRate						reference = null,
			SclPosition					positionReference = SclPosition.After,
			SclElement					referenceNoTyped = null )

			: base( sclMng, parent, xelement, sclAttributeDefinition,
				createXElement, ( reference != null ) ? reference : referenceNoTyped, positionReference )
		{
			// Runs after the base constructor, which receives the typed reference or else the
			// untyped one. The wrapper is added to its parent at position 0, and then OnCreated
			// runs.
			if( parent != null )
				GetParent().AddChild( this, 0 );

			OnCreated( sclMng, parent, xelement );
		}

		public static BitRate CreateAndAddToList(
			SclElement					parent,
			XElement					node,
			List< SclElement >			bitRates = null,
			bool						createXElement = false,
			BitRate						reference = null,
			SclPosition					positionReference = SclPosition.After,
			SclElementMng				elementMng = null,
			SclElement					referenceNoTyped = null )
		{
			BitRate bitRate = null;
			// The parent's manager wins over elementMng. If neither is available, the result is
			// null.
			SclElementMng mng = ( parent != null ) ? parent.GetMng() : elementMng;

			if( mng != null )
			{
				SclAttributeDefinition					att = null;
				List< SclAttributeDefinition >			lattr = new ();

				if( lattr != null )
				{
					// All three definitions are created with the same arguments, although the
					// notes mark multiplier and unit [0..1] and value [1]. A null from any Create
					// call ends the method with null before construction.
					att = SclAttributeDefinition.Create( SclDef.SCL_A_multiplier, true, null ); // [0..1]
					if( att == null ) return bitRate;
					lattr.Add( att );

					att = SclAttributeDefinition.Create( SclDef.SCL_A_unit, true, null ); // [0..1]
					if( att == null ) return bitRate;
					lattr.Add( att );

					att = SclAttributeDefinition.Create( SclDef.SCL_A_value, true, null ); // [1]
					if( att == null ) return bitRate;
					lattr.Add( att );

					bitRate = new BitRate(
						mng,
						parent,
						node,
						lattr,
						createXElement,
						reference,
						positionReference,
						referenceNoTyped );

					if( bitRate != null )
					{
						if( bitRates != null )
						{
							if( reference != null )
							{
								// Example: with list [P, Q, R] and reference R, After gives index
								// 3, so the new item is appended after R. Before gives index 2,
								// placing it between Q and R. If R is not in the list, nothing is
								// inserted, but the object is returned.
								int index = bitRates.IndexOf( reference );
								if( index != -1 )
								{
									if( positionReference == SclPosition.After )
										index++;

									bitRates.Insert( index, bitRate );
								}
							}
							else
							{
								// With no reference, After appends and Before inserts at the
								// front. Other positions leave the list unchanged.
								if( positionReference == SclPosition.After )
									bitRates.Add( bitRate );
								else if( positionReference == SclPosition.Before )
									bitRates.Insert( 0, bitRate );
							}
						}
					}
				}
			}

			return bitRate;
		}

		public static List< SclElement > LoadAndCreateList( XElement parentElement, SclElement parentItem )
		{
			List< SclElement > list = null;

			if( parentElement != null )
			{
				// Only direct children with the namespace-qualified BitRate name are read, in
				// document order.
				IEnumerable< XElement > elements = parentElement.Elements( SclDef.ns_scl + SclDef.SCL_E_BitRate );

				list = new List< SclElement >();

				// The list is declared on parentItem even when no BitRate child exists, and
				// parentItem must be non-null at that point. With a null parentElement, nothing is
				// declared and null is returned.
				parentItem.DeclareElement( SclDef.SCL_E_BitRate, list, false, true ); // [0..1]

				foreach( XElement item in elements )
					CreateAndAddToList( parentItem, item, list );
			}

			return list;
		}

		#endregion
	}
}
