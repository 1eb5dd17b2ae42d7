/*
 * Wraps a Communication element, whose parent is read back as an SCL root, and manages three child
 * collections: texts, privates and subnetworks. CreateAndAddToList constructs the wrapper, places
 * it in the caller's list, and only then fills the three child lists from the same XML node
 * through each child type's LoadAndCreateList. The Add methods create a child inside the matching
 * list. The Remove methods take the child out of that list and out of the element tree. Objects
 * made with the constructor alone have null child lists, so the list-based methods require an
 * object from CreateAndAddToList.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Xml.Linq;

using NLog;

namespace SclMng.Core
{
	/// <summary>
	/// Communication scl element (Communication object).
	/// </summary>
	public class Communication : SclElement
	{
		#region Fields

		/// <summary>
		/// These three lists are null until CreateAndAddToList assigns them. Every Add, Remove and
		/// Get method below dereferences them.
		/// </summary>
		private List< SclElement > Texts;
		private List< SclElement > Privates;
		private List< SclElement > SubNetworks;

		#endregion


		#region Add && Remove

		public SubNetwork AddSubNetwork( string name )
		{
			// The new element is named in the SCL namespace, while its name and type attributes
			// have no namespace. The type is always the fixed string 8-MMS.
			XElement x = new XElement(
				SclDef.ns_scl + SclDef.SCL_E_SubNetwork,
				new XAttribute( SclDef.SCL_A_name, name ),
				new XAttribute( SclDef.SCL_A_type, "8-MMS" ) );
			
			// Hands off to the XElement overload, so the new subnetwork is appended after the
			// existing ones.
			return( AddSubNetwork( x ) );
		}

		#endregion


		#region Get Value

		public string GetValue()
		{
			// XElement.Value joins this element's text with that of all its descendants.
			return( GetXElement().Value );
		}

		public void SetValue( string s )
		{
			// The new text is passed to SclOperation.EChange together with the element and both
			// change-set values, rather than being written to the XElement here.
			SclOperation.EChange( Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s );
		}

		#endregion


		#region Scl attributes

		public string	SclAdesc	{ get => GetAttribute( SclDef.SCL_A_desc ); set => SetAttribute( SclDef.SCL_A_desc, value ); }

		#endregion


		#region Get Scl element || Attribute

		public SCL GetSCL() => GetParent() as SCL;

		public Text AddText(
			XElement		node,
			Text			reference = null,
			SclPosition		positionReference = SclPosition.After,
			SclElement		referenceNoTyped = null )
		{
			// This object is the parent, so no manager is passed, and createXElement is true. When
			// the reference is not in Texts, the Text is created but not listed.
			return Text.CreateAndAddToList( this, node, Texts, true, reference, positionReference, null, referenceNoTyped );
		}

		public XElement RemoveText( Text text )
		{
			// List.Remove returns false and does nothing when the text is absent. RemoveChild is
			// still called, and its result is returned.
			Texts.Remove( text ); GetParent();
			return RemoveChild( text );
		}

		public Private AddPrivate(
			XElement		node,
			Private			reference = null,
			SclPosition		positionReference = SclPosition.After,
			SclElement		referenceNoTyped = null )
		{
			return Private.CreateAndAddToList( this, node, Privates, true, reference, positionReference, null, referenceNoTyped );
		}

		public XElement RemovePrivate( Private _private )
		{
			Privates.Remove( _private ); GetParent();
			return RemoveChild( _private );
		}

		public SubNetwork AddSubNetwork(
			XElement		node,
			SubNetwork		reference = null,
			SclPosition		positionReference = SclPosition.After,
			SclElement		referenceNoTyped = null )
		{
			// Same creation path as AddText, with SubNetworks as the target list and
			// createXElement set to true.
			return SubNetwork.CreateAndAddToList( this, node, SubNetworks, true, reference, positionReference, null, referenceNoTyped );
		}

		public XElement RemoveSubNetwork( SubNetwork subNetwork )
		{
			SubNetworks.Remove( subNetwork ); GetParent();
			return RemoveChild( subNetwork );
		}

		public Text GetText()
		{
			Text text = null;

			// A Text is returned only when exactly one is held. Zero or several yield null.
			if( Texts.Count == 1 )
				text = Texts.First() as Text;

			return text;
		}

		public ReadOnlyCollection< Private > GetPrivates()
		{
			List< Private > privates = new();

			// Each entry is cast with as, so an entry of another type shows up as null in the
			// read-only copy. The copy is a new list on every call.
			foreach( SclElement i in Privates )
				privates.Add( i as Private );

			return( privates.AsReadOnly() );
		}

		public ReadOnlyCollection< SubNetwork > GetSubNetworks()
		{
			List< SubNetwork > subNetworks = new();

			foreach( SclElement i in SubNetworks )
				subNetworks.Add( i as SubNetwork );

			return( subNetworks.AsReadOnly() );
		}

		#endregion


		#region Duplicate

		/// <summary>
		/// Duplicate element in list
		/// </summary>
		/// <param name="sclElement">Scl where find 'Communication'</param>
		/// <param name="reference">Reference item from list</param>
		/// <param name="positionReference">Position element compare to reference item from list</param>
		/// <returns></returns>
		public Communication Duplicate( SclElement sclElement = null, Communication reference = null, SclPosition positionReference = SclPosition.After )
		{
			Communication communication = null;
			// The list comes from the given element, and the copy is created under that same
			// element.
			SclElement declaredsclElement = ( sclElement == null ) ? GetParent() : sclElement;

			if( declaredsclElement != null )
			{
				List< SclElement > list = declaredsclElement.GetList( SclDef.SCL_E_Communication );
				
				if( list != null )
				{
					// The copy is deep, so nested Text, Private and SubNetwork elements travel
					// with it, and CreateAndAddToList rebuilds their wrappers from it.
					XElement x = new( GetXElement() ); // duplicate by creation of new XElement based on old one
					
					if( x != null )
					{
						communication = CreateAndAddToList( declaredsclElement,
							x, list, true, reference, positionReference, null, null );
					}
				}
			}

			return communication;
		}

		#endregion

		#region Constructors

		public Communication(
			SclElementMng				sclMng,
			SclElement					parent,
			XElement					xelement,
			List< SclAttributeDefinition >	sclAttributeDefinition = null,
			bool						createXElement = false,
			Communication				reference = null,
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

		public static Communication CreateAndAddToList(
			SclElement					parent,
			XElement					node,
			List< SclElement >			communications = null,
			bool						createXElement = false,
			Communication				reference = null,
			SclPosition					positionReference = SclPosition.After,
			SclElementMng				elementMng = null,
			SclElement					referenceNoTyped = null )
		{
			Communication communication = null;
			// The parent's manager wins over elementMng. If neither exists, null is returned and
			// no child lists are loaded.
			SclElementMng mng = ( parent != null ) ? parent.GetMng() : elementMng;

			if( mng != null )
			{
				SclAttributeDefinition					att = null;
				List< SclAttributeDefinition >			lattr = new ();

				if( lattr != null )
				{
					// The only attribute definition is desc. A null from Create ends the method
					// with null.
					att = SclAttributeDefinition.Create( SclDef.SCL_A_desc, true, null ); // [0..1]
					if( att == null ) return communication;
					lattr.Add( att );

					communication = new Communication(
						mng,
						parent,
						node,
						lattr,
						createXElement,
						reference,
						positionReference,
						referenceNoTyped );

					if( communication != null )
					{
						if( communications != null )
						{
							if( reference != null )
							{
								// Example: with list [C1, C2] and reference C1, After gives index
								// 1, so the list becomes [C1, new, C2]. A reference missing from
								// the list leaves the object unlisted.
								int index = communications.IndexOf( reference );
								if( index != -1 )
								{
									if( positionReference == SclPosition.After )
										index++;

									communications.Insert( index, communication );
								}
							}
							else
							{
								if( positionReference == SclPosition.After )
									communications.Add( communication );
								else if( positionReference == SclPosition.Before )
									communications.Insert( 0, communication );
							}
						}

						// The child lists are loaded from node only after construction and
						// placement, so the object exists before its children are created. They
						// are loaded in the order Text, Private, SubNetwork.
						communication.Texts = Text.LoadAndCreateList( node, communication );
						communication.Privates = Private.LoadAndCreateList( node, communication );
						communication.SubNetworks = SubNetwork.LoadAndCreateList( node, communication );
					}
				}
			}

			return communication;
		}

		public static List< SclElement > LoadAndCreateList( XElement parentElement, SclElement parentItem )
		{
			List< SclElement > list = null;

			if( parentElement != null )
			{
				// Only direct children with the namespace-qualified Communication name are read,
				// in document order.
				IEnumerable< XElement > elements = parentElement.Elements( SclDef.ns_scl + SclDef.SCL_E_Communication );
				
				list = new List< SclElement >();

				// The list is declared on parentItem even when empty, and parentItem must be
				// non-null here. A null parentElement yields null without any declaration.
				parentItem.DeclareElement( SclDef.SCL_E_Communication, list, false, true ); // [0..1]
			
				foreach( XElement item in elements )
					CreateAndAddToList( parentItem, item, list );
			}

			return list;
		}

		#endregion
	}
}
