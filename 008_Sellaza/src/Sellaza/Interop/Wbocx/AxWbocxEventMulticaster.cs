/*
 * Keeps a reference to its owning AxWbocx and implements the control's _DWbocxEvents interface.
 */
using System.Windows.Forms;

namespace Sellaza.Interop.Wbocx
{
	public class AxWbocxEventMulticaster : WBOCXLib._DWbocxEvents 
	{
		private Sellaza.Interop.Wbocx.AxWbocx parent;
		
		internal AxWbocxEventMulticaster(Sellaza.Interop.Wbocx.AxWbocx parent)
		{
			this.parent = parent;
		}
	}
}
