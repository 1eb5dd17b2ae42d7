/*
 * Turns a flat sum-of-products list of logic operands into a tree of AND/OR gate nodes, and turns
 * such a tree back into a list. AddArgument collects operands in m_buf. Each operand holds flag
 * bits in operation and a value: OR starts a new term, AND continues the current product, and
 * BRACKET_OPEN and BRACKET_CLOSE mark grouped sums. Build copies the list, then BuildRecurse sorts
 * product terms once, factors out common operands and bracketed sums, and splits bracket products
 * into GATTER_AND nodes; CreateNodes turns what is left into leaves under OR and AND gates, and
 * CPSLTreeTools then receives the tree and the copy. Solve walks a tree the other way, multiplying
 * out AND gates with SolveBlocks. Operand objects are shared by reference across the lists and
 * intervals used here, so changing an operand's flags in one list changes it in all of them.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Drawing;

namespace PSLLib.Symbols
{
    [System.CLSCompliant(false)]
    public class CPSLLogicTree
    {
        /// <summary>
        /// Flag bits combined in LOG_OPERAND.operation; one operand may carry several, e.g.
        /// BRACKET_OPEN | AND for a bracket that multiplies onto the factor before it.
        /// </summary>
        public const ushort AND = 1;
        public const ushort OR = 2;
        public const ushort BRACKET_OPEN = 256;
        public const ushort BRACKET_CLOSE = 512;

        //node value
        public const int GATTER_AND = 0x10000;
        public const int GATTER_OR = 0x10001;

        /// <summary>
        /// Operand list in input order, where AddArgument gives the first entry OR. Build works on
        /// this list in place, so after Build it holds the reordered, partly factored remainder.
        /// </summary>
        private List<LOG_OPERAND> m_buf = new List<LOG_OPERAND>();
        /// <summary>
        /// Root of the last built tree; null until Build succeeds and after Reset.
        /// </summary>
        private PSLNODE m_tree = null; 
        /// <summary>
        /// When false, the next FindBlocks call sorts each product block by value and normalizes
        /// its flags. Build clears it, and FindBlocks and Solve set it, so that sorting happens
        /// once per build.
        /// </summary>
        private bool m_isSorted = false;
        /// <summary>
        /// Orders operands by value only, ascending, ignoring flags; returning -1/0/1 instead of a
        /// difference keeps large values from overflowing the result.
        /// </summary>
        public static int Compare(LOG_OPERAND x, LOG_OPERAND y) {
            if (y.value == x.value) return 0;
            if (y.value > x.value) return -1;
            return 1;
        }

        public static int PairDist(OpInterval pr)
        {
            return pr.GetSize();
        }

        /// <summary>
        /// Two intervals count as matching when their lengths are equal; the operands inside are
        /// not compared. ExtractBracket and FindTerms use this as their match test.
        /// </summary>
        public static bool CompareRange(OpInterval a, OpInterval b)
        {
            return PairDist(a) == PairDist(b);
        }

        /// <summary>
        /// Predicate for List.FindIndex that is true when the operand has any bit of flag set; with
        /// a combined flag such as BRACKET_OPEN | OR either bit is enough.
        /// </summary>
        private static Predicate<LOG_OPERAND> CheckOpFlag(ushort flag)
        {
            return o => 0 != (o.operation & flag);
        }

        /// <summary>
        /// Inverse of CheckOpFlag, true when no bit of flag is set; FindBlocks uses it to find
        /// where a run of AND operands ends.
        /// </summary>
        private static Predicate<LOG_OPERAND> CheckOpFlagNeg(ushort flag)
        {
            return o => 0 == (o.operation & flag);
        }

        private static bool CheckOpFlag(LOG_OPERAND o, ushort flag)
        {
            return 0 != (o.operation & flag);
        }

        /// <summary>
        /// Tests bits of the operand value rather than its operation, as TraceBuffer does for the
        /// invert marker.
        /// </summary>
        private static bool CheckValFlag(LOG_OPERAND o, uint flag)
        {
            return 0 != (o.value & flag);
        }

        /// <summary>
        /// Drops the tree; Build passes false so the collected operands survive.
        /// </summary>
        public void Reset(bool clearBuf = true)
        {
            m_tree = null;
            if (clearBuf)
                m_buf.Clear();
        }

        /// <summary>
        /// The first operand in the buffer is forced to OR whatever op says, so the list always
        /// opens with a new term. The uint argument is cast to int for storage.
        /// </summary>
        public void AddArgument(uint arg, char op)
        {
            m_buf.Add(new LOG_OPERAND(m_buf.Count() < 1 ? (char)OR : op, (int) arg));
        }

        /// <summary>
        /// Returns null for an empty buffer; otherwise a tree rooted at a GATTER_OR node, or at
        /// that node's only child.
        /// </summary>
        public PSLNODE Build()
        {
            Reset(false);
            if (m_buf.Count() < 1)
            {
                return null;
            }

            m_tree = new PSLNODE(GATTER_OR);
            m_isSorted = false;
            // The copy for OptimizeTree is taken first because BuildRecurse sorts m_buf, rewrites
            // operand flags and removes operands from it.
            List<LOG_OPERAND> buffer = new List<LOG_OPERAND>(m_buf);
            BuildRecurse(m_buf, m_tree);
            CPSLTreeTools.OptimizeTree(ref m_tree, buffer);
            // When the root OR gate has a single child that itself has children, that child
            // becomes the root and the wrapper is detached.
            PSLNODE node = m_tree.child;
            if (node != null && node.child != null && node.next == null)
            {
                m_tree.child = null;
                m_tree = node;
            }
            return m_tree;
        }

        /// <summary>
        /// Builds the subtree for one flat operand list under pParent in three stages. First it
        /// tries to pull a common factor out of the product terms (FactorOfProduct), then it tries
        /// to pull a factor out of the resulting bracketed sum (FactorOutSum). Last, it repeatedly
        /// peels bracket products off the factored list as GATTER_AND nodes, recursing into each
        /// bracket. Operands still left in buf are turned into leaves by CreateNodes, and buf is
        /// modified in place.
        /// </summary>
        private void BuildRecurse(List<LOG_OPERAND> buf, PSLNODE pParent)
        {
            if (pParent == null || buf.Count < 1) { return; }
            List<LOG_OPERAND> product = new List<LOG_OPERAND>();
            List<OpInterval> opIntVec;
            List<LOG_OPERAND> factors;
            // Factoring needs at least one product term and a non-empty common factor. If
            // FactorOfProduct gives up because some term is the factor alone, it has already
            // restored buf and its partial result is discarded. In that case, and when either
            // earlier test fails, product stays empty and only CreateNodes does work.
            if (FindBlocks(buf, out opIntVec, BRACKET_OPEN | OR, AND) > 0
                && FindCommonFactors(buf, opIntVec, out factors)
                && FactorOfProduct(buf, opIntVec, factors, out product) == false)
            {
                opIntVec.Clear();
                product.Clear();
                factors.Clear();
            }

            List<LOG_OPERAND> bracket = new List<LOG_OPERAND>();
            List<LOG_OPERAND> restTerm = new List<LOG_OPERAND>();
            List<LOG_OPERAND> outFaktor = new List<LOG_OPERAND>();
            // ExtractBracket removes operands from its list, so it gets a copy of the list; the
            // operand objects inside are still those of product.
            List<LOG_OPERAND> usedOP = new List<LOG_OPERAND>(product);
            if (ExtractBracket(ref usedOP, ref bracket, ref restTerm))
            {
                // Each summand of the bracket becomes its own OR term for FactorOutSum. Because
                // bracket holds the same objects as product, this also rewrites their flags inside
                // product.
                for (int i = bracket.Count() - 1; i >= 0; --i)
                {
                    var o = bracket[i];
                    o.operation = OR;
                    bracket[i] = o;
                }

                // If buf still holds terms equal to each summand times one common factor, that
                // factor comes back in outFaktor and is appended to product as a further bracket
                // group.
                if (FactorOutSum(buf, bracket, outFaktor) > 0)
                {
                    var o = outFaktor[0];
                    o.operation = OR;
                    outFaktor[0] = o;

                    AppendToBracketFactor(product, outFaktor);
                }
            }
            // Each pass turns one chain of bracket products, or failing that one bracketed term
            // found by ExtractBracket, into a GATTER_AND node; the loop ends when neither is
            // found.
            while (product.Count() > 0)
            {
                List<LOG_OPERAND> prodPrefix = new List<LOG_OPERAND>();
                List<LOG_OPERAND> prodPostfix = new List<LOG_OPERAND>();
                List<OpInterval> bracketTermsVec;
                // Placeholder interval. FindBracketProducts resets its indices, and from then on
                // they index product, not buf; an empty range means no leading factors.
                var usedPair = new OpInterval(buf, buf.Count - 1, buf.Count - 1);
                // ExtractBracket runs only when no bracket products were found; then prodPrefix
                // receives the bracket contents and prodPostfix the factors written in front of
                // it.
                if (FindBracketProducts(product, 0, product.Count, out bracketTermsVec, usedPair) < 1 &&
                    ExtractBracket(ref product, ref prodPrefix, ref prodPostfix) == false)
                {
                    break;
                }

                PSLNODE nodeGatter = new PSLNODE(GATTER_AND);
                // Each bracket group is copied without its markers: the first operand becomes a
                // plain OR term start and the closing flag is cleared, so the recursion sees an
                // ordinary sum. For example, c with OPEN|AND and d with OR|CLOSE become +c +d.
                for (int i1 = 0; i1 < bracketTermsVec.Count(); ++i1)
                {
                    List<LOG_OPERAND> v1 = new List<LOG_OPERAND>();
                    for (int i2 = bracketTermsVec[i1].GetFirstIdx(); i2 < bracketTermsVec[i1].GetLastIdx(); ++i2)
                    {
                        v1.Add(product[i2]);
                    }
                    var o = v1[0];
                    o.operation = OR;
                    v1[0] = o;
                    o = v1[v1.Count - 1];
                    o.operation &= ~(uint)BRACKET_CLOSE;
                    v1[v1.Count - 1] = o;

                    BuildRecurse(v1, nodeGatter);
                }
                // Leading factors found by FindBracketProducts, such as a*b in a*b*(c+d)*(e+f), go
                // into the same AND gate as the brackets.
                if (usedPair.GetFirstIdx() != usedPair.GetLastIdx())
                {
                    List<LOG_OPERAND> v1 = new List<LOG_OPERAND>();
                    for (int i2 = usedPair.GetFirstIdx(); i2 < usedPair.GetLastIdx(); ++i2)
                    {
                        v1.Add(product[i2]);
                    }
                    BuildRecurse(v1, nodeGatter);

                }
                // Same marker stripping as for bracket groups, applied to the bracket contents
                // taken by ExtractBracket.
                if (prodPrefix.Count() > 0)
                {
                    var o = prodPrefix[0];
                    o.operation = OR;
                    prodPrefix[0] = o;
                    o = prodPrefix[prodPrefix.Count - 1];
                    o.operation &= ~(uint)BRACKET_CLOSE;
                    prodPrefix[prodPrefix.Count - 1] = o;

                    BuildRecurse(prodPrefix, nodeGatter);
                }

                // Empty when ExtractBracket was not used, and BuildRecurse returns at once for an
                // empty list.
                BuildRecurse(prodPostfix, nodeGatter);
                CPSLTreeTools.AppendChild(ref pParent, nodeGatter);
                // Groups are removed from the last one back, and the leading factors after them,
                // so every range still to be removed keeps valid indices.
                for (int i = bracketTermsVec.Count() - 1; i >= 0; --i)
                {
                    product.RemoveRange(bracketTermsVec[i].GetFirstIdx(),
                        bracketTermsVec[i].GetLastIdx() - bracketTermsVec[i].GetFirstIdx());
                }
                if (PairDist(usedPair) > 0)
                {
                    product.RemoveRange(usedPair.GetFirstIdx(), usedPair.GetLastIdx() - usedPair.GetFirstIdx());
                }
            }
            // Operands of buf that were not factored out become leaves here.
            CreateNodes(buf, pParent);
        }

        /// <summary>
        /// Flattens a tree back into sum-of-products form in buf. A leaf adds one operand, an OR
        /// gate concatenates its flattened children, and an AND gate multiplies its children out
        /// term by term with SolveBlocks. For example, AND(OR(a,b), c) yields +a*c +b*c. m_isSorted
        /// is set so that a later FindBlocks does not re-sort such output.
        /// </summary>
        public void Solve(PSLNODE node, ref List<LOG_OPERAND> buf)
        {
            if (node.child == null)
            {
                // A leaf starts its own term with OR; only a childless node holding the GATTER_AND
                // code is joined by AND, and only when buf already has an operand.
                char o = node.value == GATTER_AND && buf.Count() > 0 ? (char)AND : (char)OR;
                buf.Add(new LOG_OPERAND(o, node.value));
                return;
            }
            m_isSorted = true;
            for (PSLNODE current = node.child; current != null; current = current.next)
            {
                List<LOG_OPERAND> v = new List<LOG_OPERAND>();
                Solve(current, ref v);
                // SolveBlocks replaces buf with a new list through the ref parameter rather than
                // appending to it.
                if (node.value == GATTER_AND)
                    SolveBlocks(buf, ref v, ref buf);
                else
                    buf.AddRange(v);
            }
        }

        /// <summary>
        /// Returns the live list, not a copy; after Build it holds the list as BuildRecurse left
        /// it.
        /// </summary>
        public List<LOG_OPERAND> GetBuffer()
        {
            return m_buf;
        }

        /// <summary>
        /// A half-open range [begin, end) of an operand list, together with a copy of the operand
        /// references in that range taken when the interval is made. GetFirstIdx and GetLastIdx
        /// refer to the source list, while GeValue and GetBuffer index the copy from zero. Changing
        /// the indices later does not refresh the copy, and later edits to the source list are not
        /// seen.
        /// </summary>
        public class OpInterval
        {
            private List<CPSLLogicTree.LOG_OPERAND> m_buffer = new List<CPSLLogicTree.LOG_OPERAND>();
            /// <summary>
            /// Covers the whole list, from index 0 to Count.
            /// </summary>
            public OpInterval(System.Collections.Generic.List<CPSLLogicTree.LOG_OPERAND> b)
            {
                m_buffer.Clear();
                m_buffer.AddRange(b);
                m_beginIdx = 0;
                m_endIdx = m_buffer.Count();
            }

            public OpInterval(System.Collections.Generic.List<CPSLLogicTree.LOG_OPERAND> b, int beginIdx, int endIdx)
            {
                m_buffer.Clear();
                for (int i = beginIdx; i < endIdx; ++i)
                {
                    m_buffer.Add(b[i]);
                }
                m_beginIdx = beginIdx;
                m_endIdx = endIdx;
            }

            public void SetFirstIdx(int v)
            {
                m_beginIdx = v;
            }

            public void SetLastIdx(int v)
            {
                m_endIdx = v;
            }

            public int GetFirstIdx()
            {
                return m_beginIdx;
            }

            public int GetLastIdx()
            {
                return m_endIdx;
            }

            public int GetSize()
            {
                return m_endIdx - m_beginIdx;
            }

            public List<int> GetIndexList()
            {
                return Enumerable.Range(GetFirstIdx(), GetLastIdx()).ToList();
            }

            public List<LOG_OPERAND> GetBuffer()
            {
                return m_buffer;
            }

            /// <summary>
            /// idx counts from the interval's start, not from the source list's start.
            /// </summary>
            public LOG_OPERAND GeValue(int idx)
            {
                return m_buffer[idx];
            }

            private int m_beginIdx;
            private int m_endIdx;
        }

        /// <summary>
        /// Orders intervals by their first differing operand: operands are compared by reference,
        /// position by position, up to the shorter length, and at the first mismatch the difference
        /// of values decides. When one interval is a prefix of the other they compare equal,
        /// whatever their lengths. For example, [a,b] against [a,c] with b.value 3 and c.value 5
        /// gives -2.
        /// </summary>
        public class LessRange : IComparer<OpInterval>
        {
            public int Compare(OpInterval a, OpInterval b)
            {
                int distA = CPSLLogicTree.PairDist(a);
                int distB = CPSLLogicTree.PairDist(b);
                int minDist = Math.Min(distA, distB);
                int i = 0;
                for (; i < minDist; ++i)
                {
                    if (a.GeValue(i) != b.GeValue(i)) break;
                }
                return i != minDist ? a.GeValue(i).value - b.GeValue(i).value : 0;
            }
        }

        public class OperandComparer : IComparer<LOG_OPERAND>
        {
            public int Compare(LOG_OPERAND x, LOG_OPERAND y)
            {
                return CPSLLogicTree.Compare(x, y);
            }
        }

        /// <summary>
        /// One operand, holding flag bits from the constants above in operation and an input value.
        /// It is a class, so lists share instances and flag edits show everywhere. Sorting uses
        /// CompareTo, which goes by value, but Equals is not overridden, so Intersect, Except and
        /// Distinct in this class match operands by reference.
        /// </summary>
        public class LOG_OPERAND : IComparable<LOG_OPERAND>
        {
            public uint operation;
            public int value;

            /// <summary>
            /// The char operator is widened into the uint flag field, so passing (char)OR or
            /// (char)AND stores that flag.
            /// </summary>
            public LOG_OPERAND(char op = '\x0', int v = 0)
            {
                operation = op;
                value = v;
            }

            public int CompareTo(LOG_OPERAND other)
            {
                return CPSLLogicTree.Compare(this, other);
            }
        };

        /// <summary>
        /// Tree node in first-child/next-sibling form: child points to the first operand or
        /// sub-gate, and next to the following sibling. value is a gate code or an operand value,
        /// and pos and pConnect hold a rectangle and connection points.
        /// </summary>
        public class PSLNODE
        {
            public PSLNODE next = null;
            public PSLNODE child = null;
            public int value = 0;
            public Melrovex.Win32.Interop.RECT pos;
            public List<System.Drawing.PointF> pConnect = null;
            public PSLNODE(int v, PSLNODE n = null, PSLNODE c = null)
            {
                pos.left = 0;
                pos.top = 0;
                pos.bottom = 0;
                pos.right = 0;
                value = v;
                next = n;
                child = c;
            }
            // simple copy method
            public PSLNODE(PSLNODE node)
            {
                // Copies pos and value and, recursively, the whole next and child chains, so
                // copying a node duplicates all its later siblings too; pConnect stays null.
                pos = node.pos;
                value = node.value;
                if (node.next != null)
                    next = new PSLNODE(node.next);
                if (node.child != null)
                    child = new PSLNODE(node.child);
            }
        };

        /// <summary>
        /// Sorts the operands of each OR term by value and rewrites their flags so each term is OR
        /// followed by ANDs. It then reorders the terms with LessRange, writes them back into buf
        /// and returns the new count. With combine set, a term keeps one operand per distinct
        /// object, taken at the index of the first operand with that value anywhere in buf.
        /// </summary>
        public static int SortOpVec(List<LOG_OPERAND> buf, bool combine)
        {
            List<LOG_OPERAND> tgt = new List<LOG_OPERAND>(buf.Count());

            List<OpInterval> vecORBlocks = FindORBlocks(buf);
            for (int i = 0; i < vecORBlocks.Count(); i++)
            {
                int beginIdx = (vecORBlocks[i]).GetFirstIdx();
                int endIdx = (vecORBlocks[i]).GetLastIdx();
                uint numAdd = (uint)(vecORBlocks[i]).GetSize();
                buf.Sort(beginIdx, (int)numAdd, new CPSLLogicTree.OperandComparer());
                int tgtInitSize = tgt.Count();
                if (false == combine)
                {
                    for (int j = beginIdx; j < endIdx; ++j)
                    {
                        tgt.Add(buf[j]);
                    }
                }
                else
                {
                    foreach (int k in UniqueIdx(buf, vecORBlocks[i].GetFirstIdx(),
                                                 vecORBlocks[i].GetSize()))
                    {
                        tgt.Add(buf[k]);
                    }
                }
                // Only the entries just added are rewritten: the first of the term gets OR and the
                // rest AND, e.g. a term c, a sorted to a, c becomes +a *c. These are shared
                // objects, so buf's operands change too.
                for (int j = tgt.Count() - 1; j >= tgtInitSize; --j)
                {
                    tgt[j].operation = j > tgtInitSize ? AND : OR;
                }
            }
            vecORBlocks.Clear();  //delete old blocks
            // Terms are found again in tgt because combining may have shortened them.
            vecORBlocks = FindORBlocks(tgt);

            vecORBlocks.Sort(0, vecORBlocks.Count(), new LessRange());
            int oldVecSize = vecORBlocks.Count();
            if (combine == true)
            {
                vecORBlocks.Sort(0, vecORBlocks.Count(), new LessRange());
                oldVecSize = Unique(vecORBlocks, 0, vecORBlocks.Count()).Count();
            }
            // buf is rebuilt from tgt in the sorted term order.
            buf.Clear();
            for (int i = 0; i < vecORBlocks.Count(); ++i)
            {
                for (int j = vecORBlocks[i].GetFirstIdx(); j < vecORBlocks[i].GetLastIdx(); ++j)
                {
                    buf.Add(tgt[j]);
                }
            }

            return buf.Count();
        }

        /// <summary>
        /// For each distinct operand object among count entries from index, returns the index in
        /// the whole of buf of the first operand with the same value.
        /// </summary>
        private static List<int> UniqueIdx(List<LOG_OPERAND> buf, int index, int count)
        {
            List<int> res = new List<int>();
            List<LOG_OPERAND> work = new List<LOG_OPERAND>();
            while (count-- > 0) work.Add(buf[index++]); // every idx is used at most once

            using (IEnumerator<LOG_OPERAND> i = work.Distinct().ToList().GetEnumerator())
                while (i.MoveNext())
                {
                    LOG_OPERAND lop = i.Current;
                    int v2 = buf.FindIndex(s => s.value == lop.value);
                    res.Add(v2);
                }
            return res;
        }

        /// <summary>
        /// Same as UniqueIdx for intervals: distinct by reference, each mapped to its first index
        /// in buf.
        /// </summary>
        private static List<int> Unique(List<OpInterval> buf, int index, int count)
        {
            List<int> res = new List<int>();
            List<OpInterval> work = new List<OpInterval>();
            while (count-- > 0) work.Add(buf[index++]); // every idx is used at most once

            using (IEnumerator<OpInterval> i = work.Distinct().ToList().GetEnumerator())
                while (i.MoveNext())
                {
                    var lop = i.Current;
                    int v2 = buf.FindIndex(s => (s == lop));
                    res.Add(v2);
                }
            return res;
        }

        /// <summary>
        /// Finds product terms. Each block starts at an operand with a flag1 bit and runs through
        /// the following operands that carry a flag2 bit, ending before the first that does not;
        /// terms with no flag2 operand are not reported. For example, with flag1 OR|BRACKET_OPEN
        /// and flag2 AND on +a +b *c +d *e +f, the blocks are [1,3) for b*c and [3,5) for d*e,
        /// while a and f stand alone and are skipped.
        /// </summary>
        private int FindBlocks(List<LOG_OPERAND> list, out List<OpInterval> opIntVec, ushort flag1, ushort flag2)
        {
            int beginIdx = 0, endIdx = list.Count();
            opIntVec = new List<OpInterval>();
            while (true)
            {
                int orIdx = list.FindIndex(beginIdx, endIdx - beginIdx, CheckOpFlag(flag1));
                if (orIdx == -1) orIdx = endIdx;
                int bracketOpenIdx = list.FindIndex(orIdx, endIdx - orIdx, CheckOpFlag(flag2));
                if (bracketOpenIdx == -1)
                    break;
                // Moves orIdx forward over neighbouring flag1 operands, so the block starts right
                // before its first flag2 operand. It never moves onto that flag2 operand.
                while (orIdx + 1 < bracketOpenIdx && CheckOpFlag(list[orIdx + 1], flag1))
                {
                    ++orIdx;
                }
                // The next search resumes at the first operand past the AND run, which starts the
                // following term.
                beginIdx = list.FindIndex(bracketOpenIdx, endIdx - bracketOpenIdx, CheckOpFlagNeg(flag2));
                if (beginIdx == -1) beginIdx = endIdx;
                opIntVec.Add(new OpInterval(list, orIdx, beginIdx));
            }

            // Only the first call after Build sorts each block by value and resets its flags to OR
            // then ANDs, dropping any bracket flags inside. The copied buffers of the intervals
            // keep the order from before the sort.
            if (m_isSorted == false)
            {
                for (int i = 0; i < opIntVec.Count(); ++i)
                {
                    AdjustBlock(list, opIntVec[i].GetFirstIdx(), opIntVec[i].GetLastIdx(), true);
                }
                m_isSorted = true;
            }
            return opIntVec.Count();
        }

        /// <summary>
        /// Intersects the copied operands of every pair of blocks and keeps the largest
        /// intersection seen; on a tie the pair found first wins. Fewer than two blocks give no
        /// pairs and false, and matching is by operand reference.
        /// </summary>
        private bool FindCommonFactors(List<LOG_OPERAND> buff,
                                        List<OpInterval> opIntVec, out List<LOG_OPERAND> factors)
        {
            int maxSize = 0;
            foreach(OpInterval i in opIntVec)
                if (i.GetSize() > maxSize) { maxSize = i.GetSize(); }
            List<LOG_OPERAND> vecProd = new List<LOG_OPERAND>(maxSize);
            factors = new List<LOG_OPERAND>();
            for (int i = opIntVec.Count() - 1; i > 0; --i)
            {
                for (int j = i - 1; j >= 0; --j)
                {
                    var first = opIntVec[i].GetBuffer();
                    var second = opIntVec[j].GetBuffer();
                    var factVec = first.Intersect(second);
                    if (factVec.Count() > factors.Count())
                    {
                        factors.Clear();
                        factors.AddRange(factVec);
                    }
                }
            }
            return factors.Count() > 0;
        }

        /// <summary>
        /// Rewrites the blocks that contain all factors as factors*(rest1 + rest2 ...). restVec
        /// gets the factors, then each block's remaining operands as a term, and those blocks are
        /// removed from buf. It returns false and restores buf's contents when a matching block
        /// holds the factors alone. For example, blocks a*b and a*c with factor a give a*(b+c): +a,
        /// then b with OPEN|AND and c with OR|CLOSE.
        /// </summary>
        private bool FactorOfProduct(List<LOG_OPERAND> buf, List<OpInterval> opIntVec, List<LOG_OPERAND> factors,
                                      out List<LOG_OPERAND> restVec)
        {
            // every factor must appear in every intervall
            restVec = new List<LOG_OPERAND>();
            AdjustBlock(factors, 0, factors.Count(), false);
            restVec.AddRange(factors);
            int initSize = restVec.Count();
            List<LOG_OPERAND> vecResult = new List<LOG_OPERAND>(buf.Count());
            // to rerestore initial buf in case of failure
            List<LOG_OPERAND> copyOfBuff = new List<LOG_OPERAND>(buf);

            // Walking the blocks from last to first lets RemoveRange leave earlier block indices
            // valid, and inserting each remainder at initSize keeps the remainders in their
            // original order.
            for (int i = opIntVec.Count() - 1; i >= 0; --i)
            {
                if (opIntVec[i].GetBuffer().Intersect(factors).Count() != factors.Count())
                {
                    // no common factors
                    continue;
                }
                var factVec = opIntVec[i].GetBuffer().Except(factors);

                if (factVec.Count() < 1)
                {
                    // assign initial value
                    buf.Clear();
                    buf.AddRange(copyOfBuff);
                    return false;
                }
                vecResult = factVec.ToList();
                AdjustBlock(vecResult, 0, vecResult.Count(), false);
                for (int j = 0; j < vecResult.Count(); ++j)
                {
                    restVec.Insert(initSize + j, vecResult[j]);
                }
                buf.RemoveRange(opIntVec[i].GetFirstIdx(), opIntVec[i].GetLastIdx() - opIntVec[i].GetFirstIdx());
            }
            // The first remainder operand opens the bracket and is joined to the factors by AND,
            // and the last one closes it. If no block matched, restVec holds just the factors and
            // true is still returned.
            if (restVec.Count() > initSize)
            {
                restVec[initSize].operation = BRACKET_OPEN | AND;
                restVec[restVec.Count() - 1].operation |= BRACKET_CLOSE;
            }
            return true;
        }

        /// <summary>
        /// True when every interval in the v2 range also occurs, by reference, in the v1 range.
        /// </summary>
        private bool includes(List<CPSLLogicTree.OpInterval> v1, int first1, int last1, List<CPSLLogicTree.OpInterval> v2, int first2, int last2)
        {
            List<OpInterval> d1 = v1.GetRange(first1, last1 - first1);
            return (v2.GetRange(first2, last2 - first2).Except(d1)).Any() == false;
        }

        /// <summary>
        /// Searches buf for product terms of the form summand*F, with one F shared by every summand
        /// of summe. Each F found is appended to result as a new OR term and the matched terms are
        /// removed from buf. Returns the number of operands collected in result, or 0 on null or
        /// empty input.
        /// </summary>
        private int FactorOutSum(List<LOG_OPERAND> buf, List<LOG_OPERAND> summe, List<LOG_OPERAND> result)
        {
            if (summe == null || summe.Count < 1 || buf == null || buf.Count < 1) { return 0; }
            result.Clear();
            List<LOG_OPERAND> work = new List<LOG_OPERAND>(buf.Count());
            List<LOG_OPERAND> copyOfBuff = new List<LOG_OPERAND>(buf.Count());
            List<LOG_OPERAND> vecResult = new List<LOG_OPERAND>(buf.Count());

            List<OpInterval> temp;
            // Without product blocks, summe is a plain sum, so each operand is its own summand.
            if (FindBlocks(summe, out temp, OR, AND) < 1)
            {
                for (int i = 0; i < summe.Count(); ++i)
                    temp.Add(new OpInterval(summe, i, i + 1));
            }

            bool foundFactor = true;
            do
            {
                List<OpInterval> res;
                // Each round rescans buf because earlier rounds removed terms. It stops when buf
                // is shorter than summe, has no product terms left, or no factor was found.
                if (buf.Count() < summe.Count() || FindBlocks(buf, out res, BRACKET_OPEN | OR, AND) < 1)
                    break;
                foundFactor = false;
                for (int i = 0; i < res.Count() && foundFactor == false; ++i)
                {
                    var lv = res[i];
                    for (int j = 0; j < temp.Count(); ++j)
                    {
                        var rv = temp[j];
                        if (!rv.GetBuffer().Except(lv.GetBuffer()).Any())
                        {
                            // lhs and rhs are aliases of res and temp, not copies.
                            List<OpInterval> lhs = res;
                            List<OpInterval> rhs = temp;

                            lhs.Remove(lv);
                            lhs.Remove(rv);
                            List<LOG_OPERAND> prod = new List<LOG_OPERAND>(CPSLLogicTree.PairDist(lv));

                            // res - rv 
                            prod = lv.GetBuffer().Except(rv.GetBuffer()).ToList();
                            List<ushort> posArr = new List<ushort>();
                            // FindTerms must place every summand; posArr receives the index in lhs
                            // of the term matched for each summand.
                            if (FindTerms(prod, lhs, rhs, posArr))
                            {
                                var o = prod[0];
                                o.operation = OR;
                                prod[0] = o;

                                result.AddRange(prod);

                                foundFactor = true;
                                // lv was taken out of lhs above; it goes back at the end so its
                                // range is removed from buf with the others.
                                lhs.Add(lv);
                                posArr.Add((ushort)(lhs.Count() - 1));
                                // remove all belonging terms
                                posArr.Sort();
                                // Each pass picks the remaining entry with the highest start index
                                // and removes its range, so the ranges still to be removed keep
                                // valid indices.
                                while (posArr.Count() > 0)
                                {
                                    var bklast = res[0].GetFirstIdx();
                                    int currIdx = 0, bkidx;
                                    for (int k1 = posArr.Count() - 1; k1 >= 0; --k1)
                                    {
                                        var v = lhs[posArr[k1]];
                                        if (v.GetFirstIdx() < bklast) continue;
                                        currIdx = k1;
                                        bklast = v.GetFirstIdx();
                                    }

                                    bkidx = lhs[posArr[currIdx]].GetLastIdx();
                                    posArr.RemoveAt(currIdx);
                                    // remove those terms from buffer
                                    buf.RemoveRange(bklast, bkidx - bklast);
                                }
                                break;
                            }
                        } // check if version of the current factor fits the found factor
                    }
                }
            }
            while (foundFactor == true);

            return result.Count();
        }

        /// <summary>
        /// Normalizes a range into one product term: it optionally sorts the range by value, then
        /// gives the first operand OR and the rest AND, dropping any bracket flags. The range must
        /// hold at least one operand, since the first one is written before the end is checked.
        /// </summary>
        private static void AdjustBlock(List<LOG_OPERAND> buff, int beginIdx, int endIdx, bool sort = false)
        {
            if (sort)
                buff.Sort(beginIdx, endIdx - beginIdx, System.Collections.Generic.Comparer<LOG_OPERAND>.Default);
            buff[beginIdx++].operation = OR;
            for (int i = beginIdx; i < endIdx; ++i)
            {
                buff[i].operation = AND;
            }
        }

        /// <summary>
        /// Turns a flat sum of products into leaves. A one-operand term becomes a leaf directly
        /// under the OR gate, and a longer term becomes a GATTER_AND node with one leaf per
        /// operand. Under an OR parent the terms go straight in; under any other parent they are
        /// gathered in a new OR gate that is attached only if it got children. For example, +a +b
        /// *c gives OR(a, AND(b, c)).
        /// </summary>
        private void CreateNodes(List<LOG_OPERAND> list, PSLNODE pParent)
        {
            PSLNODE pCurrOR = pParent.value == GATTER_OR ? pParent : new PSLNODE(GATTER_OR);
            // here we create nodes of type gatter_and only if there is a conjunction inside the current OR block
            PSLNODE pCurrAND = null;
            for (int i = 0; i < list.Count(); ++i)
            {
                LOG_OPERAND lo = list[i];
                // BRACKET_OPEN starts a new term here, just as OR does.
                bool newOrBlock = (lo.operation & OR) > 0 || (lo.operation & BRACKET_OPEN) != 0;
                // OR: close current AND block; is OR block?
                if (newOrBlock && pCurrAND != null)
                {
                    CPSLTreeTools.AppendChild(ref pCurrOR, pCurrAND);
                    pCurrAND = null;
                }
                // Single-operand term: this is the last operand, or the next operand's flags are
                // not exactly AND.
                if (newOrBlock && (lo == list[list.Count() - 1]/*last element of the vector */
                    || list[i + 1].operation != AND))
                {
                    CPSLTreeTools.AppendChild(ref pCurrOR, new PSLNODE(lo.value));
                    continue;
                }
                if (pCurrAND == null || newOrBlock) // new AND block
                {
                    pCurrAND = new PSLNODE(GATTER_AND);
                }

                CPSLTreeTools.AppendChild(ref pCurrAND, new PSLNODE(lo.value));
            }
            if (pCurrAND != null)
            {
                CPSLTreeTools.AppendChild(ref pCurrOR, pCurrAND);
            }
            if (pCurrOR != pParent)
            {
                // wrap GATTER_OR
                if (pCurrOR.child == null)
                {
                    pCurrOR.child = null;
                }
                else
                {
                    CPSLTreeTools.AppendChild(ref pParent, pCurrOR);
                }
            }
        }

        /// <summary>
        /// Takes the first term of the form factors*(sum): bracket gets the operands from the
        /// opening one through the closing one, and restTerm the factors before it. Later bracketed
        /// terms whose bracket has the same length also give their factors to restTerm. In buf,
        /// each such term loses its factors and its opening operand, and the rest of its bracket
        /// stays in place. Returns false when no OR, opening and closing operand follow one
        /// another.
        /// </summary>
        private bool ExtractBracket(ref List<LOG_OPERAND> buf, ref List<LOG_OPERAND> bracket, ref List<LOG_OPERAND> restTerm)
        {
            int notFoundIdx = -1;
            int orIdx = notFoundIdx, bracketOpenIdx = notFoundIdx, bracketCloseIdx = notFoundIdx;
            if (FindBracketTerm(buf, 0, buf.Count(), ref orIdx, ref bracketOpenIdx, ref bracketCloseIdx) == false)
            {
                return false;
            }
            for (int i = bracketOpenIdx; i < (bracketCloseIdx + 1); ++i)
                bracket.Add(buf[i]);
            for (int i = orIdx; i < bracketOpenIdx; ++i)
                restTerm.Add(buf[i]);

            notFoundIdx = -1;
            int orIdx2 = notFoundIdx, bracketOpenIdx2 = notFoundIdx, bracketCloseIdx2 = notFoundIdx;
            int searchIdx = bracketCloseIdx + 1;

            while (true)
            {
                bool found = FindBracketTerm(buf, searchIdx, buf.Count(), ref orIdx2, ref bracketOpenIdx2, ref bracketCloseIdx2);
                if (found == false) break;
                if (CompareRange(new OpInterval(buf, bracketOpenIdx, bracketCloseIdx), new OpInterval(buf, bracketOpenIdx2, bracketCloseIdx2)))
                {
                    for (int i = orIdx2; i < bracketOpenIdx2; ++i)
                        restTerm.Add(buf[i]);
                    // Removal always happens at orIdx2, so this drops the factors and the opening
                    // operand; the search restarts at the same index because the list has shrunk.
                    for (int i = orIdx2; i < bracketOpenIdx2 + 1; ++i)
                        buf.RemoveAt(orIdx2);
                }
                else
                {
                    searchIdx = bracketCloseIdx2 + 1;
                }
            }
            // The first term's factors and opening operand are removed last because they lie
            // before every later index used above.
            for (int i = orIdx; i < bracketOpenIdx + 1; ++i)
                buf.RemoveAt(orIdx);

            return true;
        }

        /// <summary>
        /// Scans forward once: the first operand with OR from beginIdx, then the first with
        /// BRACKET_OPEN at or after it, then the first with BRACKET_CLOSE at or after that, so one
        /// operand may satisfy several steps. All three outputs start at -1, and true needs all
        /// three to be found.
        /// </summary>
        private bool FindBracketTerm(List<CPSLLogicTree.LOG_OPERAND> buff, int beginIdx, int endIdx, ref int orIdx, ref int bracketOpenIdx, ref int bracketCloseIdx)
        {
            int idx = beginIdx;
            orIdx = bracketOpenIdx = bracketCloseIdx = -1;
            for (; idx < endIdx; ++idx)
            {
                if (CheckOpFlag(buff[idx], OR))
                {
                    orIdx = idx;
                    break;
                }
            }
            for (; idx < endIdx; ++idx)
            {
                if (CheckOpFlag(buff[idx], BRACKET_OPEN))
                {
                    bracketOpenIdx = idx;
                    break;
                }
            }
            for (; idx < endIdx; ++idx)
            {
                if (CheckOpFlag(buff[idx], BRACKET_CLOSE))
                {
                    bracketCloseIdx = idx;
                    break;
                }
            }
            return (orIdx != -1 && bracketOpenIdx != -1 && bracketCloseIdx != -1);
        }

        /// <summary>
        /// Multiplies two sums term by term: each OR term of src1 is followed by each OR term of
        /// src2, and the joining operand is set to AND. For example, +a +b times +c +d gives +a*c
        /// +a*d +b*c +b*d. If either side is empty the other is returned as is; otherwise tgt gets
        /// a new list in which the same operand objects appear in several terms.
        /// </summary>
        private static void SolveBlocks(List<CPSLLogicTree.LOG_OPERAND> src1, ref List<CPSLLogicTree.LOG_OPERAND> src2, ref List<CPSLLogicTree.LOG_OPERAND> tgt)
        {
            if (src1.Count() < 1) { tgt = src2; return; }
            if (src2.Count() < 1) { tgt = src1; return; }
            List<OpInterval> firstVec = FindORBlocks(src1);
            List<OpInterval> secondVec = FindORBlocks(src2);
            List<CPSLLogicTree.LOG_OPERAND> target = new List<CPSLLogicTree.LOG_OPERAND>();
            for (int i = 0; i < firstVec.Count(); ++i)
            {
                for (int j = 0; j < secondVec.Count(); ++j)
                {
                    int saveSize = target.Count();
                    for (int k = firstVec[i].GetFirstIdx(); k < firstVec[i].GetLastIdx(); ++k)
                    {
                        target.Add(src1[k]);
                    }

                    for (int k = secondVec[j].GetFirstIdx(); k < secondVec[j].GetLastIdx(); ++k)
                    {
                        target.Add(src2[k]);
                    }
                    // The first operand taken from src2 sits right after the src1 term, and
                    // forcing it to AND joins the two into one product; this edits the shared
                    // object.
                    target[saveSize + PairDist(firstVec[i])].operation = AND;
                }
            }
            tgt = target;
        }

        /// <summary>
        /// Splits a list into terms: a new term starts at every operand after index 0 whose flags
        /// are not exactly AND, so bracket-flagged operands also split. For example, +a *b +c gives
        /// [0,2) and [2,3), and an empty list gives no terms.
        /// </summary>
        private static List<OpInterval> FindORBlocks(List<CPSLLogicTree.LOG_OPERAND> src)
        {
            List<OpInterval> result = new List<OpInterval>();

            if (src.Count() < 1) return result;
            uint frontIdx = 0;
            for (int i = 1; i < src.Count(); ++i)
            {
                if (src[i].operation != AND)
                {
                    result.Add(new OpInterval(src, (int)frontIdx, i));
                    frontIdx = (uint)i;
                }
            }
            result.Add(new OpInterval(src, (int)frontIdx, src.Count()));
            return result;
        }

        /// <summary>
        /// For each summand in vec2, from last to first, forms summand plus faktor as a sorted
        /// product term and looks from the end of vec1 for an interval of the same length, adding
        /// its index to posArr. It stops at the first summand without a match and returns true only
        /// when every summand was matched. The match is by length alone, the same vec1 index can be
        /// recorded twice, and AdjustBlock here rewrites the flags of the shared operand objects.
        /// </summary>
        private static bool FindTerms(List<LOG_OPERAND> faktor, List<OpInterval> vec1, List<OpInterval> vec2,
                                              List<ushort> posArr)
        {
            posArr.Clear();
            for (int j = vec2.Count() - 1; j >= 0; --j)
            {
                List<LOG_OPERAND> work = new List<LOG_OPERAND>();
                for (int k = 0; k < vec2[j].GetSize(); ++k)
                {
                    work.Add(vec2[j].GeValue(k));
                }

                work.AddRange(faktor);
                AdjustBlock(work, 0, work.Count(), true);

                OpInterval val = new OpInterval(work, 0, work.Count());
                int i = vec1.Count() - 1;
                for (; i >= 0; --i)
                {
                    if (CompareRange(vec1[i], val))
                    {
                        break;
                    }
                }
                if (i < 0) break;
                posArr.Add((ushort)i);
            }
            return posArr.Count() == vec2.Count();
        }

        /// <summary>
        /// Finds a chain of bracket groups joined by AND, such as (c+d)*(e+f), between beginIdx and
        /// endIdx, and reports each group as [open, close+1). A group joins the chain only when its
        /// opening operand directly follows the previous closing one and carries AND. restterm is
        /// then set to the run of AND-joined factors in front of the first group, or left empty at
        /// endIdx.
        /// </summary>
        private static int FindBracketProducts(List<LOG_OPERAND> list, int beginIdx, int endIdx, out List<OpInterval> result, OpInterval restterm)
        {
            result = new List<OpInterval>();
            restterm.SetFirstIdx(endIdx);
            restterm.SetLastIdx(endIdx);
            int startIdx = beginIdx;
            while (true)
            {
                int idx = beginIdx;
                int bopenIdx, bcloseIdx;
                bopenIdx = bcloseIdx = -1;
                for (; idx < endIdx; ++idx)
                {
                    if (CheckOpFlag(list[idx], BRACKET_OPEN))
                    {
                        bopenIdx = idx;
                        break;
                    }
                }
                for (; idx < endIdx; ++idx)
                {
                    if (CheckOpFlag(list[idx], BRACKET_CLOSE))
                    {
                        bcloseIdx = idx;
                        break;
                    }
                }
                if (bcloseIdx == -1)
                    break;
                int bopenIdx2, bcloseIdx2;
                bopenIdx2 = bcloseIdx2 = -1;

                for (; idx < endIdx; ++idx)
                {
                    if (CheckOpFlag(list[idx], BRACKET_OPEN))
                    {
                        bopenIdx2 = idx;
                        break;
                    }
                }
                for (; idx < endIdx; ++idx)
                {
                    if (CheckOpFlag(list[idx], BRACKET_CLOSE))
                    {
                        bcloseIdx2 = idx;
                        break;
                    }
                }
                if (bcloseIdx2 == -1) break;
                // check if we have an alternate product - a*(...)
                if (bopenIdx2 == (bcloseIdx + 1) && (list[bopenIdx2].operation & AND) > 0)
                {
                    if (result.Count() < 1)
                        result.Add(new OpInterval(list, bopenIdx, (bcloseIdx + 1)));
                    result.Add(new OpInterval(list, bopenIdx2, (bcloseIdx2 + 1)));
                }
                else if (result.Count() > 0)
                {
                    // A gap after a chain ends it; before any chain is found, the scan just moves
                    // on.
                    break;
                }
                // The second group becomes the first of the next pair, so a longer chain grows by
                // one group per pass.
                beginIdx = bopenIdx2;
            }
            // rest; prepended factors!
            if (result.Count() > 0)
            {
                // For example, with a OR, b AND, c OPEN|AND, d OR|CLOSE, e OPEN|AND and f OR|CLOSE
                // at indices 0..5, the groups are [2,4) and [4,6). Walking back from 2 over the
                // AND operands at 2 and 1 stops at 0, so restterm is [0,2), i.e. a*b.
                int factorIdx = result[0].GetFirstIdx();
                for (; factorIdx > startIdx && (list[factorIdx].operation & AND) > 0; factorIdx--) ;

                // no single implicator e.g (a*b+c)
                if (factorIdx < result[0].GetFirstIdx())
                {
                    restterm.SetFirstIdx(factorIdx);
                    restterm.SetLastIdx(result[0].GetFirstIdx());
                }
            }
            return result.Count();
        }

        /// <summary>
        /// Appends newVec and marks the leading operands of buf as a bracket group of their own.
        /// buf[0] gets BRACKET_OPEN, and the operand just before the next opening operand gets
        /// BRACKET_CLOSE; if no later operand opens a bracket, no closing flag is set.
        /// </summary>
        private static void AppendToBracketFactor(List<LOG_OPERAND> buf, List<LOG_OPERAND> newVec)
        {
            buf.AddRange(newVec);
            buf[0].operation |= BRACKET_OPEN;
            for (int i = 1; i < buf.Count(); ++i)
            {
                if (CheckOpFlag(buf[i], BRACKET_OPEN))
                {
                    buf[i - 1].operation |= BRACKET_CLOSE;
                    return;
                }
            }
        }

        /// <summary>
        /// Renders each operand as its operator marks (+ for OR, * for AND, ( and ) for brackets)
        /// followed by its value in hex. When Common.INPUT_INVERT_FLAG is set in the value, it
        /// writes ! and the value without that bit.
        /// </summary>
        public static void TraceBuffer(string message, List<LOG_OPERAND> list)
        {
            StringBuilder sb = new StringBuilder();
            foreach (LOG_OPERAND o in list)
            {
                if (CheckOpFlag(o, OR)) sb.Append('+');
                if (CheckOpFlag(o, AND)) sb.Append('*');
                if (CheckOpFlag(o, BRACKET_OPEN)) sb.Append('(');
                if (CheckValFlag(o, Common.INPUT_INVERT_FLAG))
                    sb.Append(String.Format("!{0:X}", o.value & ~Common.INPUT_INVERT_FLAG));
                else
                    sb.Append(String.Format("{0:X}", o.value));
                if (CheckOpFlag(o, BRACKET_CLOSE)) sb.Append(")");
                sb.Clear();
            }
        }
    };
}
