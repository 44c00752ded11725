/*
 * Hands window message 52429 to the owner's km, WParam as state and LParam as error; others go to
 * the base window.
 */
using Microsoft.WindowsCE.Forms;
namespace nsoftware.core
{
	internal class ipw61dn : MessageWindow
	{
		private ipw61bv owner;
		internal ipw61dn(ipw61bv owner)
		{
			this.owner = owner;
		}
		protected override void WndProc(ref Message m)
		{
			if (m.Msg == 52429)
			{
				this.owner.km(m.Msg, (int)m.WParam, (int)m.LParam);
			}
			else
			{
				base.WndProc(ref m);
			}
		}
	}
}
