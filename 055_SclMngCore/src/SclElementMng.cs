using NLog;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Xml.Linq;

namespace SclMng.Core
{
    /**
        * Manages a routing table to have all SCL resource available form a DOM leaf node.
        * In this specific application, the SclElementMng also manages open SCL file operation. 
        * We currently only care about value typed element to handle lists. Considering complex typed elements merits to refactor the way
        * we see documents
        * By the way, AlernRef is a complex type containing e.g. desc, but cannot be linked from this SclMng implemnation.
        * */
    public class SclElementMng
    {
        /// <summary>
        /// One SclElement per XElement; keyed by node reference, so equal-looking nodes stay
        /// distinct.
        /// </summary>
        Dictionary<XElement, SclElement> XelementSclElement;
        SclChangeSet ChangeSet;
        SclProgress Progress;
        SCL SCL_;
        public SCL SCL { get { return SCL_; } }

        private SclElementMng(SclChangeSet changeSet)
        {
            // Initial capacity only avoids rehashing for large files; it does not cap the size.
            XelementSclElement = new Dictionary<XElement, SclElement>(10000);
            ChangeSet = changeSet;
            Progress = null;
            SCL_ = null;
        }
        private SclElementMng(SclChangeSet changeSet, SclProgress progress) : this(changeSet)
        {
            Progress = progress;
        }

        public static SclElementMng CreateSclElemMng(SclChangeSet changeSet)
        {
            return new SclElementMng(changeSet);
        }

        public static SclElementMng CreateSclElemMng (SclChangeSet changeSet,SclProgress progress)
        { 
            return new SclElementMng(changeSet, progress);
        }

        public void SetSCL(SCL sCL)
        {
            SCL_ = sCL;
        }

        public SclChangeSet GetChangetSet()
        {
            return ChangeSet;
        }

        public SclProgress GetProgress()
        {
            return Progress;
        }

        internal void Declare(XElement xelement, SclElement sclItem)
        {
            // The first registration for a node wins; later ones are ignored.
            if (GetSclElem(xelement) == null)
            {
                XelementSclElement.Add(xelement, sclItem);
            }
        }

        internal void Remove(XElement xelement)
        {
            // Removing an unregistered node does nothing.
            if (GetSclElem(xelement) != null)
            {
                XelementSclElement.Remove(xelement);
            }
        }

    
        public SclElement GetSclElem(XElement xelement)
        {
            SclElement sclElem = null;

            XelementSclElement.TryGetValue(xelement, out sclElem);

            return sclElem;
        }

        /// <summary>
        /// Returns a snapshot; later Declare or Remove calls do not change it.
        /// </summary>
        public ReadOnlyCollection<SclElement> GetSclElemS()
        {
            return XelementSclElement.Values.ToList().AsReadOnly();
        }

        private static Logger logger = LogManager.GetCurrentClassLogger();
    }
}
