/*
 * Wraps a Server element, whose parent is read back as an AccessPoint, and manages five child
 * collections: texts, privates, authentications, logical devices and associations.
 * CreateAndAddToList constructs the wrapper, places it in the caller's list, and then loads each
 * child list from the same XML node through that child type's LoadAndCreateList. The Add and
 * Remove methods keep each list and the element tree in step. The Get methods return single items
 * or read-only copies. The child lists are null until CreateAndAddToList runs, so list access
 * requires an object built that way.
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
	/// Server scl element (Server object).
	/// </summary>
	public class Server : SclElement
	{
		#region Local fields

		/// <summary>
		/// These lists are assigned only at the end of CreateAndAddToList. Until then, every Add,
		/// Remove and Get method that uses them would dereference null.
		/// </summary>
		private List< SclElement > Texts;
		private List< SclElement > Privates;
		private List< SclElement > Authentications;
		private List< SclElement > LDevices;
		private List< SclElement > Associations;

		#endregion


		#region Events

		/// <summary>
		/// The empty override replaces the base behaviour without calling it, so the OnCreated call
		/// at the end of the constructor does nothing for a Server.
		/// </summary>
		public override void OnCreated( SclElementMng sclMng, SclElement parent = null, XElement xelement = null )
		{
		}

		#endregion


		#region Build extension

		public override void BuildExtension()
		{
			base.BuildExtension();
		}

		#endregion


		#region Get

		public LDevice GetLDevice( string name )
		{
			// Looks up the first logical device whose inst attribute equals name, using exact,
			// case-sensitive string comparison. Returns null when none matches. A fresh list is
			// built on every call.
			return GetLDevices().ToList().Find( e => e.SclAinst == name );
		}

		/// <summary>
		/// Get Server element inside element as unknown value
		/// </summary>
		/// <returns></returns>
		public string GetValue()
		{
			// XElement.Value joins this element's text with that of all its descendants.
			return GetXElement().Value;
		}

		/// <summary>
		/// Set Server element inside element as unknown value
		/// </summary>
		/// <param name="s"></param>
		public void SetValue( string s )
		{
			// The new text is passed to SclOperation.EChange together with the element and both
			// change-set values, rather than being written to the XElement here.
			SclOperation.EChange( Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s );
		}

		#endregion


		#region Scl attributes

		/// <summary>
		/// Both attributes are read and written as strings by name, so timeout is not parsed here.
		/// </summary>
		public string	SclAdesc	{ get => GetAttribute( SclDef.SCL_A_desc ); set => SetAttribute( SclDef.SCL_A_desc, value ); }
		public string	SclAtimeout	{ get => GetAttribute( SclDef.SCL_A_timeout ); set => SetAttribute( SclDef.SCL_A_timeout, value ); }

		#endregion


		#region Get Scl element || Attribute


		/// <summary>
		/// Yields null when there is no parent or the parent is not an AccessPoint.
		/// </summary>
		public AccessPoint GetAccessPoint() => GetParent() as AccessPoint;

		public Text AddText(
			XElement		node,
			Text			reference = null,
			SclPosition		positionReference = SclPosition.After,
			SclElement		referenceNoTyped = null )
		{
			// Every Add method passes this object as the parent, no manager, and createXElement
			// set to true. A reference that is not in the target list leaves the new child
			// unlisted.
			return Text.CreateAndAddToList( this, node, Texts, true, reference, positionReference, null, referenceNoTyped );
		}

		public XElement RemoveText( Text text )
		{
			// List.Remove quietly returns false for an absent item. RemoveChild still runs, and
			// its result is returned.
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

		public Authentication AddAuthentication(
			XElement		node,
			Authentication	reference = null,
			SclPosition		positionReference = SclPosition.After,
			SclElement		referenceNoTyped = null )
		{
			// The new child is placed in Authentications. GetAuthentication below returns it only
			// while it is the sole entry.
			return Authentication.CreateAndAddToList( this, node, Authentications, true, reference, positionReference, null, referenceNoTyped );
		}

		public XElement RemoveAuthentication( Authentication authentication )
		{
			Authentications.Remove( authentication ); GetParent();
			return RemoveChild( authentication );
		}

		public LDevice AddLDevice(
			XElement		node,
			LDevice			reference = null,
			SclPosition		positionReference = SclPosition.After,
			SclElement		referenceNoTyped = null )
		{
			// The new device goes into LDevices, which makes it visible to GetLDevices and
			// GetLDevice by name.
			return LDevice.CreateAndAddToList( this, node, LDevices, true, reference, positionReference, null, referenceNoTyped );
		}

		public XElement RemoveLDevice( LDevice lDevice )
		{
			// After the device is removed from LDevices, GetLDevice can no longer find it by inst.
			LDevices.Remove( lDevice ); GetParent();
			return RemoveChild( lDevice );
		}

		public Association AddAssociation(
			XElement		node,
			Association		reference = null,
			SclPosition		positionReference = SclPosition.After,
			SclElement		referenceNoTyped = null )
		{
			return Association.CreateAndAddToList( this, node, Associations, true, reference, positionReference, null, referenceNoTyped );
		}

		public XElement RemoveAssociation( Association association )
		{
			Associations.Remove( association ); GetParent();
			return RemoveChild( association );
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

			// Each entry is cast with as, so an entry of another type becomes null in the copy.
			foreach( SclElement i in Privates )
				privates.Add( i as Private );

			return( privates.AsReadOnly() );
		}

		public Authentication GetAuthentication()
		{
			Authentication authentication = null;

			// An Authentication is returned only when exactly one is held. Zero or several yield
			// null.
			if( Authentications.Count == 1 )
				authentication = Authentications.First() as Authentication;

			return authentication;
		}

		public ReadOnlyCollection< LDevice > GetLDevices()
		{
			List< LDevice > lDevices = new();

			// Entries are cast with as into a new read-only list on each call. Callers cannot
			// change LDevices through the result.
			foreach( SclElement i in LDevices )
				lDevices.Add( i as LDevice );

			return( lDevices.AsReadOnly() );
		}

		public ReadOnlyCollection< Association > GetAssociations()
		{
			List< Association > associations = new();

			// Builds a fresh read-only copy in which each entry is cast with as.
			foreach( SclElement i in Associations )
				associations.Add( i as Association );

			return( associations.AsReadOnly() );
		}

		#endregion


		#region Duplicate

		/// <summary>
		/// Duplicate element in list
		/// </summary>
		/// <param name="sclElement">Scl where find 'Server'</param>
		/// <param name="reference">Reference item from list</param>
		/// <param name="positionReference">Position element compare to reference item from list</param>
		/// <returns></returns>
		public Server Duplicate( SclElement sclElement = null, Server reference = null, SclPosition positionReference = SclPosition.After )
		{
			Server server = null;
			// The list comes from the given element, and the copy is created under that same
			// element.
			SclElement declaredsclElement = ( sclElement == null ) ? GetParent() : sclElement;

			if( declaredsclElement != null )
			{
				// Null is returned when there is neither a given element nor a parent, or when
				// that element has no Server list.
				List< SclElement > list = declaredsclElement.GetList( SclDef.SCL_E_Server );
				
				if( list != null )
				{
					// The copy is deep, so all five kinds of child element are rebuilt as wrappers
					// by CreateAndAddToList.
					XElement x = new( GetXElement() ); // duplicate by creation of new XElement based on old one
					
					if( x != null )
					{
						server = CreateAndAddToList( declaredsclElement,
							x, list, true, reference, positionReference, null, null );
					}
				}
			}

			return server;
		}

		#endregion

		#region Constructors

		public Server(
			SclElementMng				sclMng,
			SclElement					parent,
			XElement					xelement,
			List< SclAttributeDefinition >	sclAttributeDefinition = null,
			bool						createXElement = false,
			Server						reference = null,
			SclPosition					positionReference = SclPosition.After,
			SclElement					referenceNoTyped = null )

			: base( sclMng, parent, xelement, sclAttributeDefinition,
				createXElement, ( reference != null ) ? reference : referenceNoTyped, positionReference )
		{
			// Runs after the base constructor, which receives the typed reference or else the
			// untyped one. The wrapper is added to its parent at position 0, and then the empty
			// OnCreated override runs.
			if( parent != null )
				GetParent().AddChild( this, 0 );

			OnCreated( sclMng, parent, xelement );
		}

		public static Server CreateAndAddToList(
			SclElement					parent,
			XElement					node,
			List< SclElement >			servers = null,
			bool						createXElement = false,
			Server						reference = null,
			SclPosition					positionReference = SclPosition.After,
			SclElementMng				elementMng = null,
			SclElement					referenceNoTyped = null )
		{
			Server server = null;
			// The parent's manager wins over elementMng. With neither, null is returned and no
			// child lists are loaded.
			SclElementMng mng = ( parent != null ) ? parent.GetMng() : elementMng;

			if( mng != null )
			{
				SclAttributeDefinition					att = null;
				List< SclAttributeDefinition >			lattr = new ();

				if( lattr != null )
				{
					// Definitions are built for desc and timeout. A null from either Create call
					// returns null before construction.
					att = SclAttributeDefinition.Create( SclDef.SCL_A_desc, true, null ); // [0..1]
					if( att == null ) return server;
					lattr.Add( att );

					att = SclAttributeDefinition.Create( SclDef.SCL_A_timeout, true, null ); // [0..1]
					if( att == null ) return server;
					lattr.Add( att );

					server = new Server(
						mng,
						parent,
						node,
						lattr,
						createXElement,
						reference,
						positionReference,
						referenceNoTyped );

					if( server != null )
					{
						if( servers != null )
						{
							if( reference != null )
							{
								// Example: with list [S1, S2, S3] and reference S2, After gives
								// index 2, placing the new server between S2 and S3. Before gives
								// index 1, placing it between S1 and S2.
								int index = servers.IndexOf( reference );
								if( index != -1 )
								{
									if( positionReference == SclPosition.After )
										index++;

									servers.Insert( index, server );
								}
							}
							else
							{
								// With no reference, After appends and Before inserts at index 0.
								// Other positions leave the list unchanged.
								if( positionReference == SclPosition.After )
									servers.Add( server );
								else if( positionReference == SclPosition.Before )
									servers.Insert( 0, server );
							}
						}

						// Child lists are loaded only after the server is constructed and listed,
						// in the order Text, Private, Authentication, LDevice, Association.
						server.Texts = Text.LoadAndCreateList( node, server );
						server.Privates = Private.LoadAndCreateList( node, server );
						server.Authentications = Authentication.LoadAndCreateList( node, server );
						server.LDevices = LDevice.LoadAndCreateList( node, server );
						server.Associations = Association.LoadAndCreateList( node, server );
					}
				}
			}

			return server;
		}

		public static List< SclElement > LoadAndCreateList( XElement parentElement, SclElement parentItem )
		{
			List< SclElement > list = null;

			if( parentElement != null )
			{
				// Only direct children with the namespace-qualified Server name are read, in
				// document order.
				IEnumerable< XElement > elements = parentElement.Elements( SclDef.ns_scl + SclDef.SCL_E_Server );
				
				list = new List< SclElement >();

				// The list is declared on parentItem even when empty, and parentItem must be
				// non-null here. A null parentElement returns null without any declaration.
				parentItem.DeclareElement( SclDef.SCL_E_Server, list, false, true ); // [0..1]
			
				foreach( XElement item in elements )
					CreateAndAddToList( parentItem, item, list );
			}

			return list;
		}

		#endregion
	}
}
