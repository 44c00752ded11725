/*
 * Passes the outermost element's indexed pairs from cu and cy to target.hn, and uses depth to tell
 * that element from nested ones. b3 raises depth and b4 lowers it, while a6 sets it back to zero
 * before base.a6 runs, so a reused parser starts at the outermost level again.
 */
using nsoftware.core;
using nsoftware.core.j2cs;

namespace nsoftware.core
{
    internal class FeedAttributeParser : ipw61d4
    {
        private ipw61em target;
        private int depth = 0;

        public FeedAttributeParser(ipw61em target, object state)
            : base(null, state)
        {
            this.target = target;
        }

        protected internal override void b2(char value)
        {
            // Once base.b2 returns, any exception held in c is thrown from here instead of staying
            // stored.
            base.b2(value);
            if (null != this.c)
            {
                throw this.c;
            }
        }

        public override void a6()
        {
            this.depth = 0;
            base.a6();
        }

        public override void b3(ipw61s elementNamespace, ipw61s elementName, ipw61s qualifiedName, bool isEmpty)
        {
            try
            {
                // Pairs are forwarded only while depth is 0, meaning every earlier b3 call has
                // been matched by b4. The index runs from 1 to ew() inclusive. Any ipw61bn thrown
                // in the loop, FeedException included, is discarded, and depth still rises.
                if (0 == this.depth)
                {
                    for (int index = 1; index <= this.ew(); index++)
                    {
                        this.target.hn(this.cu(index), this.cy(index));
                    }
                }
            }
            catch (ipw61bn)
            {
            }

            this.depth++;
        }

        public override void b4(ipw61s elementNamespace, ipw61s elementName, ipw61s qualifiedName, bool isEmpty)
        {
            this.depth--;
        }
    }
}
