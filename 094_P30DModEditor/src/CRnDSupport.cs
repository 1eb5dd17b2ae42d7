using System;
using System.Linq;

using System.Windows.Forms;

using CsDMod;
using P30DModEditor.RnDSupport;

namespace P30DModEditor
{
	class CRnDSupport
	{
		Form m_ParentForm	= null;
		//
		/// <summary>
		/// ref of class dataModel in DLL - CsDMod.dll - from form1
		/// </summary>
		dataModel m_DMod;
		/// <summary>
		/// c'tor
		/// </summary>
		/// <param name="_DMod"></param>
		public CRnDSupport( dataModel _DMod )
		{
			m_DMod = _DMod;
		}

		/// <summary>
		/// Required before the protected developer functions; the caller decides from the returned
		/// DialogResult.
		/// </summary>
		public DialogResult Login( Form _f )
		{
			m_ParentForm = _f;

			// show login box - required to get privileg to use properties
			FORM_RnDLogin frm = new FORM_RnDLogin();
			return frm.DoLogin( m_ParentForm );
		}

		/// <summary>
		/// documentation of hidden meta parameters
		/// </summary>
		/// <param name="_f"></param>
		public int printInvisibleTaggedParameters( Form _f )
		{
			// -1 means no data model or no parameters (getAnzMP is 0), so there is nothing to
			// search and no dialog opens.
			if( m_DMod == null )
				return -1;

			if( m_DMod.getAnzMP() == 0 )
				return -1;

			m_ParentForm = _f;

			FORM_SearchInvsblMstr frm = new FORM_SearchInvsblMstr( m_DMod, m_ParentForm );
			frm.ShowDialog();

			// 0 only means the dialog was shown and closed, not that anything was found.
			return 0;// search done
		}
		/// <summary>
		/// show Attribute values
		/// </summary>
		/// <param name="_f"></param>
		/// <returns></returns>
		public int showMPbyAtttributes( Form _f )
		{
			if( m_DMod == null )
				return -1;

			if( m_DMod.getAnzMP() == 0 )
				return -1;

			m_ParentForm = _f;

			FORM_InvestigateAttributes frm = new FORM_InvestigateAttributes( m_DMod, m_ParentForm );
			frm.ShowDialog();

			return 0;// search done
		}
	}
}
