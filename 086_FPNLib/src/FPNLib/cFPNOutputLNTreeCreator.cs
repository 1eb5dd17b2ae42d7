/*
 * Rebuilds the subtree for one node of an output tree from the output document. It keeps the
 * caller's element paths and mapping data, but takes names, cdc, desc and the data attribute
 * structure from the document. An LN is rebuilt with one child per existing child DO, and each
 * child is expanded through the inherited GetDA. A DO or SDO is rebuilt on its own with its
 * expansion, and any other node type yields null. Elements are found through the inherited parser
 * by path, so the document must hold every path in the given node.
 */
using System.Collections.Generic;
using System.Xml.Linq;
using FPNDataTypes;

namespace FPNLib {
    internal class cFPNOutputLNTreeCreator : cFPNLNTreeCreator {
        /// <summary>
        /// Represents OutputTree
        /// </summary>
        public cFPNMapNode GetUpdatedOutputTreeNode(cFPNMapNode outputNode, cFPNData fpnData) {
            XElement nodeElement = null;
            // The document is taken from fpnData only when none is set yet, so later calls keep
            // the first document even if fpnData changes.
            if (IEDXml == null) {
                IEDXml = fpnData.OutXMLObj;
            }

            if (outputNode.NodeType == FPNNodeType.LN) {
                nodeElement = fpnParser.GetLNFromPath(outputNode.ElementPath);
                cFPNMapNode lnNode = GenerateLNNode(nodeElement);
                // The paths and mapping from the incoming node overwrite what the element
                // produced, so the rebuilt node stays aligned with the caller's tree.
                lnNode.ElementPath = outputNode.ElementPath;
                lnNode.MappedNodePath = outputNode.MappedNodePath;
                lnNode.IsMapped = outputNode.IsMapped;
                lnNode.ChildNodes = new List<cFPNMapNode>();

                // Only DOs already present in the incoming node are rebuilt; other DOs of the LN
                // type are not added.
                foreach (var childNode in outputNode.ChildNodes) {
                  XElement doTypeElement = fpnParser.GetDOElementFromPath(childNode.ElementPath); 
                  cFPNMapNode childEdNode = GenerateLNChildNode(doTypeElement, "",""); 
                  childEdNode.ElementPath = childNode.ElementPath;
                  childEdNode.MappedNodePath = childNode.MappedNodePath;
                  childEdNode.IsMapped = childNode.IsMapped;

                  string id = doTypeElement.Attribute("type") != null ? doTypeElement.Attribute("type").Value : string.Empty;
                  AddAttribute(FPNNodeType.DOType, "id", id, "cdc", childEdNode);
                  AddAttribute(FPNNodeType.DOType, "id", id, "desc", childEdNode);
                  XElement doType = GetDoType(id);
                  if (doType != null) {
                    childEdNode.ChildNodes = new List<cFPNMapNode>();
                    GetDA(new List<XElement> { doType }, childEdNode);
                  }
                  
                  lnNode.ChildNodes.Add(childEdNode);
                }

                return lnNode;
            } else if ((outputNode.NodeType == FPNNodeType.DO) || (outputNode.NodeType == FPNNodeType.SDO)) {
                // An SDO is found with the DA path lookup and built by CreateDANode, which sets
                // its type to SDO.
                nodeElement = (outputNode.NodeType == FPNNodeType.DO) ? fpnParser.GetDOElementFromPath(outputNode.ElementPath) : fpnParser.GetDAElementFromPath(outputNode.ElementPath);
                cFPNMapNode doNode = (outputNode.NodeType == FPNNodeType.DO) ? GenerateLNChildNode(nodeElement, "","") : CreateDANode(nodeElement, "", false);

                doNode.ElementPath = outputNode.ElementPath;
                doNode.MappedNodePath = outputNode.MappedNodePath;
                doNode.IsMapped = outputNode.IsMapped;
                string id = nodeElement.Attribute("type") != null ? nodeElement.Attribute("type").Value : string.Empty;
                AddAttribute(FPNNodeType.DOType, "id", id, "cdc", doNode);
                AddAttribute(FPNNodeType.DOType, "id", id, "desc", doNode);
                XElement doType = GetDoType(id);
                if (doType != null) {
                    doNode.ChildNodes = new List<cFPNMapNode>();
                    GetDA(new List<XElement> { doType }, doNode);
                }
                return doNode;
            }
            return null;
        }
    }
}
