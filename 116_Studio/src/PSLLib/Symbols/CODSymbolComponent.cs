/*
 * Serves as a diagram node base for symbols placed on a grid, keeping a column/row address, a
 * status and an inverted flag beside the shape. SetAddress parses text into Column and Row, then
 * stores the reformatted form that GetAddress returns. The three link hooks refuse linking unless
 * a subclass overrides them.
 */
using System;
using System.Drawing;
using System.IO;

using MindFusion.Diagramming;

using Studio.Data.Driver.Iec103;

namespace PSLLib.Symbols
{
	public class CODSymbolComponent: ShapeNode
	{
		#region Properties

		public int Column { get; set; } = -1;
		public int Row { get; set; } = -1;

		protected int m_index = -1;
		protected string m_address = new string(new char[] { });
		protected SYMSTATUS m_status = SYMSTATUS.SYMSTATUS_UNINITIALIZED;

		#endregion

		#region Constructor

		public CODSymbolComponent(Diagram diag) : base(diag)
		{
			// The node's Tag refers back to the node itself, so code holding only the Tag reaches
			// this component.
			Tag = this;
		}

		#endregion

		#region Public Operations

		public void SetAddress(String s)
		{
			if (s != null)
			{
				int column, row;
				// If parsing fails, Column and Row keep their earlier values (-1 before any
				// successful parse), and the address is rebuilt from those.
				if (Common.GetColumnAndRowFromAddress(s, out column, out row))
				{
					Column = column;
					Row = row;
				}
				m_address = Common.FormatAddress(Column, Row);
			}
		}

		public String GetAddress()
		{
			return m_address;
		}

		public void SetStatus(SYMSTATUS s)
		{
			m_status = s;
		}

		public SYMSTATUS GetStatus()
		{
			return m_status;
		}

		public virtual Boolean AcceptLink(CPSLSymbolComponent source)
		{
			return false;
		}

		public virtual Boolean CanBeLinkStartPoint()
		{
			return false;
		}

		public virtual Boolean CanBeLinkEndPoint()
		{
			return false;
		}

		public Boolean Inverted { get; set; }

		#endregion

		#region Common Symbols Operations

		protected Rectangle GetBoundsToDraw()
		{
			return Rectangle.Round(Bounds);
		}

		#endregion

		#region Protected Operations

		/// <summary>
		/// Only base node state is persisted; Column, Row, address, status and Inverted are not
		/// written here.
		/// </summary>
		protected override void SaveTo(BinaryWriter writer, PersistContext context)
		{
			base.SaveTo(writer, context);
		}

		protected override void LoadFrom(BinaryReader reader, PersistContext context)
		{
			base.LoadFrom(reader, context);
		}

		#endregion

	}

}
