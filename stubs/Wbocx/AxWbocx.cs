// Stand-in for AxWbocx, the ActiveX host of the third-party Wbocx window-skinning control (an OCX,
// licensed, and there is no COM here). It holds only the members that Skinning calls and paints nothing.
using System.Windows.Forms;

namespace Sellaza.Interop.Wbocx
{
    public class AxWbocx : AxHost
    {
        public AxWbocx() : base("55d94814-5664-4d04-9804-74dd038d4ba3")
        {
        }

        public void SetRootPathStr(string path) { }
        public void SetWbHelp2Loc(string location) { }
        public void ForceSystemColours(bool value) { }
        public void UxThemeEmulation(bool toggle) { }
        public int SetVersionExpected(int version) { return 0; }
        public short LoadUIS(string filename) { return 0; }
        public void SkinAllThreads() { }
        public bool InitWB() { return false; }
        public void DoWindow(int hWnd) { }
        public void DetachWindow(int hWnd) { }
    }
}
