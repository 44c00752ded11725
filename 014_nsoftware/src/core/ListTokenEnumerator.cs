/*
 * Holds a value one step ahead: a4 returns the held current value and refills it from d(), while
 * a5 reports whether a value is still held.
 */
using System;
using nsoftware.core.j2cs;

namespace nsoftware.core
{
partial class ListTokenEnumerator : ipw61f
{
    public override System.Object a4()
    {
        System.Object previous = current;
        current = d();
        System.Object result = previous;
        return result;
    }

    public override bool a5()
    {
        bool hasMore = !(current == null);
        return hasMore;
    }

    private int state;
    private int tokenStart;
    private int position;
    private int length;
    private System.Object current;
    private ipw61s source;
}
}
