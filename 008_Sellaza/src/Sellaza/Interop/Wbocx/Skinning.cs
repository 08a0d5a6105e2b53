/*
 * Finds a skin folder by probing a few relative directories, then creates the AxWbocx control,
 * loads that skin and attaches it to a window handle. Apply throws if a skin is already held and
 * Dispose detaches the window and releases it.
 */
using System;
using System.IO;
using System.Reflection;
using System.Windows.Forms;

namespace Sellaza.Interop.Wbocx {
    public class Skinning : IDisposable {

        /// <summary>
        /// Probed in order against the current directory; the first folder containing name\name.uis
        /// wins.
        /// </summary>
        private static readonly string[] SkinLocations = {
                 ".",
                 "data",
                 "Skin",
                 ".."
             };

        private AxWbocx _skin;

        /// <summary>
        /// Apply the skin.
        /// </summary>
        /// <param name="handle">The handle of the window to skin.</param>
        /// <param name="name">The name of the skin to apply. Default is PB_Dark.</param>
        public void Apply(int handle = 0, string name = "PB_Dark") {
            // Set by any earlier Apply, even one whose setup failed, until Dispose clears it.
            if(_skin != null) {
                throw new InvalidOperationException("Skinning can only be applied once.");
            }

            string skinLocation = LocateSkinning(name);

            if(skinLocation == null) {
                throw new InvalidOperationException("Skinning could not be located.\nLooked in "
                    + Path.GetFullPath("."));
            }

            try {
                _skin = new AxWbocx();

                var type = typeof(AxHost);
                // Writes AxHost's private licenseKey field by reflection before CreateControl
                // creates the control.
                var fld = type.GetField("licenseKey", BindingFlags.Instance | BindingFlags.NonPublic);
                fld.SetValue(_skin, "LICENSE_KEY_PLACEHOLDER");
                _skin.CreateControl();
                _skin.SetRootPathStr(skinLocation);

                _skin.SetWbHelp2Loc(Application.StartupPath);
                _skin.ForceSystemColours(true);
                _skin.UxThemeEmulation(true);
                _skin.SetVersionExpected(107);
                _skin.SetVersionExpected(139);
                // Relative to the root path set above, matching the file LocateSkinning found.
                _skin.LoadUIS(name + "\\" + name + ".uis");
                _skin.SkinAllThreads();
                _skin.InitWB();
                _skin.DoWindow(handle);


            } catch(Exception e) {
                // Setup errors are only logged, and _skin stays assigned, so a later Apply still
                // throws.
                Console.WriteLine(e);
            }
        }

        private static string LocateSkinning(string skinName) {
            foreach(var skinLoc in SkinLocations) {
                if(File.Exists(Path.Combine(skinLoc, skinName + "\\" + skinName + ".uis"))) {
                    return skinLoc;
                }
            }
            return null;
        }

        public void Dispose() {
            if(_skin != null) {
                _skin.DetachWindow(0);
                // Clearing the field lets Apply be called again.
                _skin = null;
            }
        }
    }
}
