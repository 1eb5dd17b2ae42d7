/*
 * Builds and tidies a logic tree of AND/OR gates and input symbols, in which each node links to
 * its first child and its next sibling, and converts it to and from a MindFusion diagram.
 * FillTreeFromDModel loads a setting's operands into a CPSLLogicTree, and OptimizeTree with
 * CombineGatter prunes and flattens a tree. LayoutTree, CenterGatter and OffsetTree write each
 * node's pos rectangle. CreateLogicCluster places gates, symbols and links at those positions, so
 * layout must run before it. BuildLogicTree goes the other way, rebuilding nodes from linked
 * components and optionally filling NodeItemMaps.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Drawing;
using System.Windows.Forms;

using MindFusion.Diagramming;
using MindFusion.Diagramming.WinForms;

using IEC103DotNetDriver.File.Iec103;
using Studio.View.Module.Document;

namespace PSLLib.Symbols
{
 #region CPSLTree

 internal class CPSLTreeTools
 {
  // Logical ops in file //
  const byte   OP_UNDEF        = 1;
  const byte   OP_OR           = 2;
  const byte   OP_AND          = 4;
  const byte   OP_LB           = 8;
  const byte   OP_RB           = 16;
  const byte   OP_NOT          = 32;
  const byte   OP_ORNOT        = 64;
  const byte   OP_ANDNOT       = 128;

  #region static public methode
  public static void Print(CPSLLogicTree.PSLNODE node)
  {
   CPSLLogicTree.PSLNODE child = node.child;
   CPSLLogicTree.PSLNODE next = node.next;

   if( node.child!=null)
    Print(node.child);
   if( node.next!=null)
    Print(node.next);
  }

  /// <summary>
  /// Bottom-up: each child is optimized first. Then a non-gate child whose value already occurred
  /// at this level is removed, a gate left with no children is removed, and a gate with exactly one
  /// child is replaced by that child, which moves to the end of the list. Example: OR(a, a, AND(b))
  /// becomes OR(a, b).
  /// </summary>
  public static void OptimizeTree(ref CPSLLogicTree.PSLNODE node,List<CPSLLogicTree.LOG_OPERAND> origVec)
  {
   // Holds values of non-gate siblings already seen; the full value is compared, so an input and
   // its inverted form are both kept.
   Hashtable table = new Hashtable();

   CPSLLogicTree.PSLNODE pn = node.child; 
   while (pn != null) {
    // Saved before the child can be unlinked, because DeleteTreeNode clears the removed node's
    // next.
    CPSLLogicTree.PSLNODE pn1 = pn.next;

    OptimizeTree(ref pn, origVec);
    bool gatter = (pn.value == CPSLLogicTree.GATTER_AND || pn.value == CPSLLogicTree.GATTER_OR);
    int v = pn.value;

    if (!gatter){
     if (table.Contains(v))
      DeleteTreeNode(node, pn);
     else
      table[v] = null;
    } else if (gatter && pn.child == null)
     DeleteTreeNode(node, pn);
    else if (gatter && pn.child.next == null){
     CPSLLogicTree.PSLNODE p1 = pn.child;
     pn.child = null;
     DeleteTreeNode(node, pn);
     AppendChild(ref node, p1);
     // When the removed gate was the last sibling, the walk continues with the moved child so it
     // is still checked for duplicates; otherwise the walk reaches it at the list's end.
     if (pn1 == null)
      pn1 = p1;
    }
    pn = pn1;
   }
   CombineGatter(ref node, origVec);
  }

  /// <summary>
  /// Unlinks pChild by patching either its predecessor's next or the parent's child pointer;
  /// nothing changes when pChild is not a direct child, and pChild keeps its own children.
  /// </summary>
  public static void DeleteTreeNode(CPSLLogicTree.PSLNODE pParent, CPSLLogicTree.PSLNODE pChild)
  {
   CPSLLogicTree.PSLNODE prev=null;

   CPSLLogicTree.PSLNODE ch = pParent.child;

   for( ; ch!=null; ch=ch.next)
   {
    if( ch == pChild )
    {
     if( prev!=null)
      prev.next = ch.next;
     else
      pParent.child = ch.next;

     ch.next = null;
     ch = null;

     break;
    }
    prev = ch;
   }
  }

  /// <summary>
  /// Walks the child list by reference to the empty next slot at its end and stores pChild there,
  /// so the parent's child list holds pChild itself.
  /// </summary>
  public static void AppendChild(ref CPSLLogicTree.PSLNODE pParent, CPSLLogicTree.PSLNODE pChild)
  {
   if (pParent != null && pChild != null) {
    ref CPSLLogicTree.PSLNODE ch = ref pParent.child;
    if( ch!=null)
     for(;ch!=null;ch = ref ch.next);

    ch = pChild;
   }
  }

  /// <summary>
  /// When every gate child has pParent's gate type, each is removed and its children are hung
  /// directly on pParent, since AND(a, AND(b, c)) equals AND(a, b, c). The list is then relinked
  /// with non-gate children first and gates after, each group keeping its order.
  /// </summary>
  public static void CombineGatter(ref CPSLLogicTree.PSLNODE pParent,List<CPSLLogicTree.LOG_OPERAND> origVec)
  {
   bool hasGatter = false;
   CPSLLogicTree.PSLNODE p = pParent.child;
   for(;p!=null;p=p.next){
    // Stops at the first gate child of a different type, so p is null afterwards only when all
    // gate children match; a non-gate parent never matches.
    if (p.value == CPSLLogicTree.GATTER_AND || p.value == CPSLLogicTree.GATTER_OR) {
     hasGatter = true;
     if (p.value != pParent.value)
      break;
    }
   }

   List <CPSLLogicTree.PSLNODE> childnode= new List<CPSLLogicTree.PSLNODE>();
   List <CPSLLogicTree.PSLNODE> removenode = new List<CPSLLogicTree.PSLNODE>();


   // Remove unecessary gatters
   if (p == null & hasGatter ){
    p = pParent.child;

    for (; p != null; p = p.next) {
     if (p.value == CPSLLogicTree.GATTER_AND || p.value == CPSLLogicTree.GATTER_OR) {
      removenode.Add(p);
      // Only the first child is stored, because AppendChild links a whole sibling chain.
      childnode.Add(p.child);
      p.child = null;
     }
    }

    // Deletion and appending both run in reverse, so AND(a, AND(b, c), AND(d)) ends as a, d, b, c;
    // a childless gate contributes null, which AppendChild ignores.
    int i = removenode.Count-1;
    for (; i >=0;i--)
     DeleteTreeNode(pParent, removenode[i]);

    i = removenode.Count-1;
    for(;i>=0;i--)
     AppendChild(ref pParent, childnode[i]);
   }
   removenode.Clear();

   // Siblings order: symbols first, then gatters
   if (pParent.child != null){
    p = pParent.child;
    for (; p != null; p = p.next) {
     if (p.value != CPSLLogicTree.GATTER_AND && p.value != CPSLLogicTree.GATTER_OR)
      removenode.Add(p);
    }

    p = pParent.child;
    for (; p != null; p = p.next) {
     if (p.value == CPSLLogicTree.GATTER_AND || p.value == CPSLLogicTree.GATTER_OR)
      removenode.Add(p);
    }

    for(int i=removenode.Count-1;i>0;i--)
     removenode[i-1].next = removenode[i];

    pParent.child = removenode[0];
    removenode[removenode.Count-1].next = null;
   }

  }


  /// <summary>
  /// Returns the number of arguments added, or 0 when no item exists at (column, row). Logic items
  /// map OR to flag 1 and AND to flag 2, with NOT and None giving 0, and the negated forms also set
  /// INPUT_INVERT_FLAG. Without logic items, each plain index is added with flag 2. Example:
  /// AND_NOT with Idx 5 adds 5 | INPUT_INVERT_FLAG with flag 2.
  /// </summary>
  public static int FillTreeFromDModel(PSLDocument doc, int column, int row,CPSLLogicTree tree)
  {
   tree.Reset(true);

   SettingsDocumentItem item;
   if (!doc.GetItem(column, row, out item))
    return 0;

   int count = 0;
   AIec103Setting setting = item.Tag as AIec103Setting;
   List<string> indexedStrings = setting.IndexStrings.ToList();

   if (setting.ValueByLogicItemList.Count > 0) {
    for (int i = 0; i < setting.ValueByLogicItemList.Count; i++) {
     int arg = setting.ValueByLogicItemList[i].Idx;
     var flags = (ushort)0;
     uint attributes = (uint)0;

     switch (setting.ValueByLogicItemList[i].Operator)
     {
      case LogicOperators.NOT:
       attributes = Common.INPUT_INVERT_FLAG;
       break;
      case LogicOperators.AND:
       flags = 2;
       break;
      case LogicOperators.OR:
       flags = 1;
       break;
      case LogicOperators.AND_NOT:
       flags = 2;
       attributes = Common.INPUT_INVERT_FLAG;
       break;
      case LogicOperators.OR_NOT:
       flags = 1;
       attributes = Common.INPUT_INVERT_FLAG;
       break;
      case LogicOperators.None:
      default:
       break;
     }

     // Save bit: INPUT_INVERT_FLAG in the most significant bit
     tree.AddArgument((uint)arg | attributes , (char)flags);
     count++;
    }
   } else {
    for (int i = 0; i < setting.ValueByIndex.Count; i++) {
     int arg = setting.ValueByIndex[i];
     tree.AddArgument((uint)arg, (char)2);
     count++;
    }
   }
   return count;
  }

  /// <summary>
  /// Returns the subtree's bounds with p0 as its top-left. Children are stacked downwards, all
  /// starting at p0.X, with GATTER_GAP_Y between neighbours. Any node with children is placed 40
  /// units right of them and centred on their span, and a leaf takes CPSLSymbol's bound size at p0.
  /// Example: two leaves of height H under a gate of height G put the gate top at p0.Y + (2H + gap
  /// - G) / 2.
  /// </summary>
  public static RectangleF LayoutTree(ref CPSLLogicTree.PSLNODE node, PointF p0)
  {
   CRect rect = new CRect(p0, new SizeF( 0,0));
   int gatter = 0;
   CPSLLogicTree.PSLNODE child = node.child;
   for(;child!=null;child=child.next){
    if (++gatter > 1){
     rect.Bottom += Common.GATTER_GAP_Y;
    }

    rect.UnionRect( rect, LayoutTree(ref child, new PointF(p0.X, rect.Bottom)));
   }

   if (gatter > 0){
    Size boundsSize = CPSLGatter.GetBoundSize(gatter);
    node.pos.left = (int)(rect.Right + 40);
    node.pos.top = (int)(rect.Top + (rect.Height - boundsSize.Height) / 2);
    rect.Right = node.pos.left + boundsSize.Width;
    node.pos.right = (int)rect.Right;
    node.pos.bottom = node.pos.top + boundsSize.Height;
    if (rect.Bottom < node.pos.bottom)
     rect.Bottom = node.pos.bottom;
   } else {
    rect = new RectangleF(p0, (SizeF)CPSLSymbol.GetBoundSize());
    node.pos.left = (int)rect.Left;
    node.pos.right = (int)rect.Right;
    node.pos.top = (int)rect.Top;
    node.pos.bottom = (int)rect.Bottom;
   }
   return rect;
  }

  /// <summary>
  /// Offsets are truncated to whole units for the node, every descendant and their connection
  /// points.
  /// </summary>
  public static void OffsetTree(ref CPSLLogicTree.PSLNODE node, SizeF s)
  {
   CPSLLogicTree.PSLNODE child = node.child;
   for(;child!=null;child=child.next)
    OffsetTree(ref child, s);

   node.pos.left += (int)s.Width;
   node.pos.right += (int)s.Width;
   node.pos.top += (int)s.Height;
   node.pos.bottom += (int)s.Height;

   if( node.pConnect!= null)
    for(int i=0;i<node.pConnect.Count;i++){
     PointF p = node.pConnect[i];
     p.X += (int)s.Width;
     p.Y += (int)s.Height;
     node.pConnect[i] = p;
    }
  }

  /// <summary>
  /// A gate value creates a new AND or OR gate, except when portNum is int.MaxValue, where pParent
  /// itself serves as the gate. The gate's children are created recursively on ports 1, 2 and so
  /// on. Any other value creates an input symbol. Each component goes into setComp.
  /// </summary>
  public static CPSLSymbolComponent CreateLogicCluster(Diagram diag, ref CPSLLogicTree.PSLNODE node, CPSLGatter pParent, ref CODComponentSet setComp, SettingsDocumentItem setting, int portNum = -1) {
   CPSLLogicTree.PSLNODE child = null;
   int gatter = 0;
   child = node.child;
   for (; child != null; child = child.next)
    ++gatter;

   // Bit 31 carries INPUT_INVERT_FLAG; -1 has every bit set and is excluded.
   bool inverted = (node.value != -1) && ((node.value >> 31) & 0x01) == 1;

   CPSLSymbolComponent ret;

   if (node.value == CPSLLogicTree.GATTER_AND || node.value == CPSLLogicTree.GATTER_OR) {
    CPSLGatter gatter1;
    if (portNum == int.MaxValue)// Dummy
     gatter1 = pParent;
    else if (node.value == CPSLLogicTree.GATTER_AND)
     gatter1 = new CPSLGatter_AND(diag);
    else
     gatter1 = new CPSLGatter_OR(diag);
    gatter1.Create(1);

    gatter1.Move(node.pos.left, node.pos.top);

    if (gatter > 0)
     gatter1.GetInputPort(gatter - 1);

    diag.Nodes.Add(gatter1);

    int idx = 0;
    child = node.child;
    for (; child != null; child = child.next)
     CreateLogicCluster(diag, ref child, gatter1, ref setComp, setting, ++idx);

    ret = gatter1;
   } else {
    CPSLSymbol sym = new CPSLSymbol(diag, true);
    sym.Create();
    sym.UpdateSymbol(node.value, setting);
    sym.SetStatus(SYMSTATUS.SYMSTATUS_INCLUSTER | SYMSTATUS.SYMSTATUS_VALID | SYMSTATUS.SYMSTATUS_ACTIVE, true);
    sym.Move(node.pos.left, node.pos.top);
    ret = sym;
    diag.Nodes.Add(sym);
   }
   setComp.Add(ret);

   // Only real port numbers get a link from parent port portNum to anchor 0; the default -1 and
   // int.MaxValue create none. The parent port then takes the node's inversion.
   if (pParent != null && portNum > 0 && portNum != int.MaxValue) {
    CPSLLinkComponent link = new CPSLLinkComponent(diag);
    link.Origin = pParent;
    link.Destination = ret;
    link.OriginAnchor = portNum;
    link.DestinationAnchor = 0;
    diag.Links.Add(link);

    CPSLSymbol sym = ret as CPSLSymbol;
    if (sym != null) {
     sym.UpdateSymbol(node.value, setting);
    }

    pParent.GetPort(portNum).SetPortInverted(inverted);
   }

   return ret;
  }

  /// <summary>
  /// Shifts each node vertically so its centre matches the centre of its already centred children;
  /// leaves keep their place. Example: children spanning 0..100 move a node at 20..40 by 50 - 30 =
  /// 20, to 40..60.
  /// </summary>
  public static RectangleF CenterGatter(ref CPSLLogicTree.PSLNODE node)
  {
   CRect rect = new CRect(0,0,0,0);
   for (CPSLLogicTree.PSLNODE child = node.child; child != null; child = child.next) {
    RectangleF rect1 = CenterGatter(ref child);
    rect.UnionRect(rect, rect1);
   }
   if (!rect.IsRectNull()) {
    float o = (rect.Top + rect.Bottom) / 2 - (node.pos.top + node.pos.bottom) / 2f;
    node.pos.bottom += (int)o;
    node.pos.top += (int)o;
   }
   return new RectangleF(node.pos.left, node.pos.top, node.pos.right - node.pos.left, node.pos.bottom - node.pos.top);
  }

  /// <summary>
  /// Filled by BuildLogicTree: component to node, node to component, node to its outgoing link, and
  /// child node to parent node.
  /// </summary>
  public  class NodeItemMaps
  {
   public Dictionary<Object, Object> mapItemToNode = new Dictionary<object,object>();
   public Dictionary<Object, Object> mapNodeToItem = new Dictionary<object,object>();
   public Dictionary<Object, Object> mapNodeToLink = new Dictionary<object,object>();
   public Dictionary<Object, Object> mapNodeToParent = new Dictionary<object,object>();
  }

  /// <summary>
  /// For a gate, each connected port from 1 upwards yields a child built recursively and appended
  /// only when that call returns true. The value becomes GATTER_OR for an OR gate, GATTER_AND for
  /// other gates, and stays unchanged for a composite. An input symbol stores its index. Bounds and
  /// the link on port 1 of a gate or port 0 of a symbol are then copied into the node.
  /// </summary>
  public static bool BuildLogicTree(CPSLLogicTree.PSLNODE pNode, CPSLSymbolComponent pComp,NodeItemMaps pMap = null)
  {
   CPSLGatter pGatter = null;

   if (pComp is CPSLGatter) {
    pGatter = pComp as CPSLGatter;
    int counter = 0;
    for (int i = pGatter.GetNumPorts(), j = 1; j < i; j++) {
     CPSLLinkComponent linkComp;
     CPSLSymbolComponent linkedComp;
     if (pGatter.GetConnectedSymbolComponent(j, out linkComp, out linkedComp)) {
      CPSLLogicTree.PSLNODE child = new CPSLLogicTree.PSLNODE(0, null, null);
      if (BuildLogicTree(child, linkedComp, pMap)) {
       AppendChild(ref pNode, child);
       counter++;
       if (pMap != null)
        pMap.mapNodeToParent[child] = pNode;
      }
     }
    }
    if (pGatter is CPSLComposite)
     ;
    else if (pGatter is CPSLGatter_OR)
     pNode.value = CPSLLogicTree.GATTER_OR;
    else
     pNode.value = CPSLLogicTree.GATTER_AND;
   } else if (pComp is CPSLSymbol) {
    CPSLSymbol pSym = pComp as CPSLSymbol;
    if (pSym.IsInputSymbol()) {
     pNode.value = pSym.GetIndex();
    }
   }

   if (pComp != null) {
    if (pMap != null) {
     pMap.mapItemToNode[pComp] = pNode;
     pMap.mapNodeToItem[pNode] = pComp;
    }

    pNode.pos.left = (int)pComp.GetBounds().Left;
    pNode.pos.top = (int)pComp.GetBounds().Top;
    pNode.pos.right = (int)pComp.GetBounds().Right;
    pNode.pos.bottom = (int)pComp.GetBounds().Bottom;

    CPSLLinkComponent linkComp;
    CPSLSymbolComponent linkedComp;

    int i = (pGatter != null) ? 1 : 0;
    if (pComp.GetConnectedSymbolComponent(i, out linkComp, out linkedComp)) {
     linkComp.GetLinkPoints(pNode);
     if (pMap != null)
      pMap.mapNodeToLink[pNode] = linkComp;
    }
   }

   return (pNode.value & ~Common.INPUT_INVERT_FLAG) >= 0;
  }
  #endregion
 }



 #endregion

 /// <summary>
 /// Setting Left or Top moves the rectangle and keeps its size, while setting Right or Bottom
 /// resizes it and keeps Left and Top, so the order of edge assignments matters.
 /// </summary>
 internal class CRect
 {
  private RectangleF m_rect = new RectangleF();
  public CRect(PointF p0, SizeF size)
  {
   m_rect.X = (p0.X);
   m_rect.Y = (p0.Y);
   m_rect.Width = (size.Width);
   m_rect.Height = (size.Height);
  }

  public CRect(RectangleF r)
  {
   m_rect.X =(r.X);
   m_rect.Y = (r.Y);
   m_rect.Width = (r.Width);
   m_rect.Height = (r.Height);
  }

  public CRect(float left, float top, float right, float bottom)
  {
   m_rect.X = (left);
   m_rect.Y = (top);
   m_rect.Width = (right - left);
   m_rect.Height = (bottom - top);
  }

  public float Left { get { return m_rect.Left; } set { m_rect.X = (value); } }
  public float Top { get { return m_rect.Top; } set { m_rect.Y = (value); } }
  public float Right { get { return m_rect.Right; } set { m_rect.Width = (value - m_rect.Left); } }
  public float Bottom { get { return m_rect.Bottom; } set { m_rect.Height = (value - m_rect.Top); } }
  public float Width { get { return m_rect.Width; }  }
  public float Height { get { return m_rect.Height; } }
  /// <summary>
  /// Serves as the unset marker for UnionRect and CenterGatter, so a zero-size rectangle at the
  /// origin also counts as unset.
  /// </summary>
  public bool IsRectNull()
  {
   return Left == 0 && Top == 0 && Right == 0 && Bottom == 0;
  }

  public static implicit operator RectangleF(CRect d)
  {
   return new RectangleF(new PointF(d.Left, d.Top), new SizeF(d.Width, d.Height));
  }
  public static implicit operator CRect(RectangleF b)
  {
   return new CRect(new PointF(b.Left, b.Top), new SizeF(b.Width, b.Height));
  }

  #region Recatangle funcs
  /// <summary>
  /// Moves each edge outward toward rect1, then toward rect2. An unset this is first seeded from
  /// rect1. An unset rect1 makes rect2 be copied only into an unset this and otherwise be ignored.
  /// A rect2 with zero width or height is skipped. Callers pass this rectangle itself as rect1.
  /// </summary>
  internal void UnionRect(RectangleF rect1, RectangleF rect2)
  {
   if ((rect1.Left == 0 && rect1.Top == 0 && rect1.Right == 0 && rect1.Bottom == 0)) {
    if (this.IsRectNull()) {
     this.Left = (rect2.Left);
     this.Top = (rect2.Top);
     this.Right = (rect2.Right);
     this.Bottom = (rect2.Bottom);
    }
    return;
   }

   if (this.IsRectNull()) {
    this.Left = (rect1.Left);
    this.Top = (rect1.Top);
    this.Right = (rect1.Right);
    this.Bottom = (rect1.Bottom);
   }

   this.Left = Math.Min(this.Left, rect1.Left);
   this.Top = Math.Min(this.Top, rect1.Top);
   this.Right = Math.Max(this.Right, rect1.Right);
   this.Bottom = Math.Max(this.Bottom, rect1.Bottom);

   if (rect2.IsEmpty){
     return;
   }

   this.Left = Math.Min(this.Left, rect2.Left);
   this.Top = Math.Min(this.Top, rect2.Top);
   this.Right = Math.Max(this.Right, rect2.Right);
   this.Bottom = Math.Max(this.Bottom, rect2.Bottom);
  }
  #endregion
 }
}
