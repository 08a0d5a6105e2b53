using System.Windows.Forms;
using Sellaza.Interop.Wbocx;
using Xunit;

namespace Sellaza.Tests
{
    public class SkinningTests
    {
        // As every program does: Apply first thing in the form's Load handler, no Try around it.
        [Fact]
        public void ApplyInAFormsLoadReturnsAndTheLoadGoesOn()
        {
            bool loadWentOn = false;
            using (var form = new Form())
            {
                var skin = new Skinning();
                form.Load += (sender, e) =>
                {
                    skin.Apply(0, "PB_Dark");
                    loadWentOn = true;
                };
                form.Show();
                Application.DoEvents();
                skin.Dispose();
            }
            Assert.True(loadWentOn);
        }
    }
}
