/*
 * Tree node with a parent link, name strings and ordered children. Adding a child with e appends
 * it to four parallel private lists (nodes, abd, abf, abe), adds it to the list in o under its
 * abf, and points the child's abb back to this node. b then turns a name into a child index, and c
 * turns that index back into a node. The shown code only ever appends to these lists, so the same
 * index matches the same child in each of them.
 */
namespace nsoftware.core {
    using System;
    using System.Collections;
    using nsoftware.core.j2cs;

    internal class ipw61e1 : Object {
        /// <summary>
        /// Parent node, set by the parent's e when this node is added.
        /// </summary>
        internal ipw61e1 abb;
        internal ipw61s abc;
        internal ipw61s abd;
        internal ipw61s abe;
        internal ipw61s abf;
        internal ipw61o f;
        internal ipw61o g;
        internal ipw61o h;
        internal ipw61o i;
        internal ipw61o j;
        private ipw61o children;
        private ipw61o childNames;
        private ipw61o childLocalNames;
        private ipw61o childQualifiedNames;
        /// <summary>
        /// q and s come from the constructor; r and t are not set here and start at 0.
        /// </summary>
        internal int q;
        internal int r;

        internal int s;
        internal int t;
        /// <summary>
        /// Maps an abf value to the list of children that share it, in the order they were added.
        /// </summary>
        internal Hashtable o;
        internal j2cs.ipw61r p;
        internal ipw61e1(ipw61e1 A_0, ipw61s A_1, ipw61s A_2, ipw61s A_3,
            ipw61o A_4, ipw61o A_5, ipw61o A_6, int A_7, int A_8) {
            abb = A_0;
            abc = A_1;
            abd = A_2;
            abe = A_3;
            // abf is A_1 joined to A_3 by ipw61s.l; A_2 is stored separately and is not part of
            // it.
            abf = ipw61s.l(A_1, A_3);
            f = new ipw61o();
            g = new ipw61o();
            h = A_4;
            i = A_5;
            j = A_6;
            children = new ipw61o();
            childNames = new ipw61o();
            childLocalNames = new ipw61o();
            childQualifiedNames = new ipw61o();
            q = A_7;

            s = A_8;
            o = new Hashtable();
            p = new j2cs.ipw61r();
        }

        public int d() {
            int u = children.g();
            return u;
        }

        private ipw61o findByQualifiedName(ipw61s A_0) {
            ipw61o u = (ipw61o)o[A_0];
            return u;
        }

        public void e(ipw61e1 A_0) {
            children.q(A_0);
            childNames.q(A_0.abd);
            childQualifiedNames.q(A_0.abf);
            childLocalNames.q(A_0.abe);
            A_0.abb = this;
            // Children with the same abf share one list; the first child with a new value creates
            // that list.
            ipw61o matches = findByQualifiedName(A_0.abf);
            if (matches == null) {
                matches = new ipw61o();
                o[A_0.abf] = matches;
            }
            matches.q(A_0);
        }

        /// <summary>
        /// Looks in abd names first, then abf, then abe, and returns the index from the first list
        /// that gives a match, or -1. If a name equals abd of child 3 and abe of child 1, the
        /// result is 3.
        /// </summary>
        public int b(ipw61s A_0) {
            int u = childNames.n(A_0);
            if (u == -1) {
                u = childQualifiedNames.n(A_0);
            }
            if (u == -1) {
                u = childLocalNames.n(A_0);
            }
            int v = u;
            return v;
        }

        /// <summary>
        /// The index comes from b or runs from 0 to d() - 1.
        /// </summary>
        public ipw61e1 c(int A_0) {
            ipw61e1 u = (ipw61e1)children.b(A_0);
            return u;
        }
    }
}
