/*
 * Supplies diagram building blocks: a node whose Tag points to itself and which can gather every
 * node reachable through its links, a node list that rejects duplicates, a link exposing its ends
 * and anchors, and a circle anchor open in both directions. The controller's removal filter
 * depends on the Tag self-reference, the dependency walk and the duplicate-free list together.
 */
using System.Collections;
using System.Collections.Generic;
using MindFusion.Diagramming;
using System.IO;


namespace PSLLib.Symbols
{
    public class CODComponent : DiagramNode
    {
        public CODComponent(Diagram diag) : base(diag)
        {
            // Setting Tag to the node itself lets code holding only a DiagramNode reach the
            // component through Tag.
            Tag = this;
        }

        /// <summary>
        /// Walks links recursively and collects every connected component. A node that is already
        /// collected is not walked again. Every linked node must be
        /// a CODComponent, or the cast throws.
        /// </summary>
        internal  void GetAllDependents(CODComponentSet pDependentSet)
        {
            foreach (DiagramLink link in GetAllLinks())
            {
                CODComponent dependentComponent = (CODComponent)((link.Origin != this) ? link.Origin : link.Destination);

                // Comparing counts shows whether Add actually appended; a duplicate leaves the
                // count unchanged, so cycles in the link graph stop the recursion.
                int countBefore = pDependentSet.Count;
                pDependentSet.Add(dependentComponent);
                if (pDependentSet.Count > countBefore)
                    dependentComponent.GetAllDependents(pDependentSet);
            }
        }
    }



    public class CODComponentSet : List<DiagramNode> 
    {
        /// <summary>
        /// This Add hides List.Add rather than overriding it, so duplicates are rejected only when
        /// called through a CODComponentSet reference. Matching uses reference equality with a
        /// linear scan.
        /// </summary>
        public void Add(DiagramNode item)
	    {
            if (this.FindIndex(x => { return (x == item); }) < 0)
            {
                base.Add(item);
            }
	    }

        public void AddRange(IEnumerable<DiagramNode> collection)
	    {
            foreach (DiagramNode item in collection)
            {
                this.Add(item);
            }
	    }
    }

    public class CODConnectionSet : DiagramLinkCollection
    {}

    public class CODConnection : DiagramLink 
    {
        public CODConnection(Diagram parent) : base(parent)
        {

        }


        public int GetSourcePort()
        {
            return OriginAnchor;
        }

        public int GetTargetPort()
        {
            return DestinationAnchor;
        }

        public DiagramNode GetSource()
        {
            return Origin;
        }

        public DiagramNode GetTarget()
        {
            return Destination;
        }

    }

    public class CODCirclePort : AnchorPoint 
    {
        /// <summary>
        /// The port accepts both incoming and outgoing links and is drawn as a circle in the shared
        /// port color.
        /// </summary>
        public CODCirclePort( Diagram diag)
        {
            AllowIncoming = true;
            AllowOutgoing = true;
            MarkStyle = MarkStyle.Circle;
            Color = Common.CirclePortColor;
        }

        protected override void SaveTo(BinaryWriter writer, PersistContext context)
        {
            base.SaveTo(writer, context);
        }

        protected override void LoadFrom(BinaryReader reader, PersistContext context)
        {
            base.LoadFrom(reader, context);
        }

    }
}
