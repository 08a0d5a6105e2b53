//------------------------------------------------------------------------------
// Strongly typed access to Properties/Resources.resx (the plugin's toolbar and editor art).
//------------------------------------------------------------------------------

namespace TextInputPlugin.Properties {
    using System;

    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    internal class Resources {

        private static global::System.Resources.ResourceManager resourceMan;

        private static global::System.Globalization.CultureInfo resourceCulture;

        internal Resources() {
        }

        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    resourceMan = new global::System.Resources.ResourceManager("TextInputPlugin.Properties.Resources", typeof(Resources).Assembly);
                }
                return resourceMan;
            }
        }

        internal static global::System.Globalization.CultureInfo Culture {
            get { return resourceCulture; }
            set { resourceCulture = value; }
        }

        internal static System.Drawing.Bitmap aligncenter_Dark {
            get {
                object obj = ResourceManager.GetObject("aligncenter_Dark", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }

        internal static System.Drawing.Bitmap aligncenter_Light {
            get {
                object obj = ResourceManager.GetObject("aligncenter_Light", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }

        internal static System.Drawing.Bitmap alignjustify_Dark {
            get {
                object obj = ResourceManager.GetObject("alignjustify_Dark", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }

        internal static System.Drawing.Bitmap alignjustify_Light {
            get {
                object obj = ResourceManager.GetObject("alignjustify_Light", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }

        internal static System.Drawing.Bitmap alignleft_Dark {
            get {
                object obj = ResourceManager.GetObject("alignleft_Dark", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }

        internal static System.Drawing.Bitmap alignleft_Light {
            get {
                object obj = ResourceManager.GetObject("alignleft_Light", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }

        internal static System.Drawing.Bitmap alignright_Dark {
            get {
                object obj = ResourceManager.GetObject("alignright_Dark", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }

        internal static System.Drawing.Bitmap alignright_Light {
            get {
                object obj = ResourceManager.GetObject("alignright_Light", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }

        internal static System.Drawing.Bitmap bg_alpha_Dark {
            get {
                object obj = ResourceManager.GetObject("bg_alpha_Dark", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }

        internal static System.Drawing.Bitmap bg_alpha_Light {
            get {
                object obj = ResourceManager.GetObject("bg_alpha_Light", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }

        internal static System.Drawing.Bitmap copy_Dark {
            get {
                object obj = ResourceManager.GetObject("copy_Dark", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }

        internal static System.Drawing.Bitmap copy_Light {
            get {
                object obj = ResourceManager.GetObject("copy_Light", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }

        internal static System.Drawing.Bitmap cut_Dark {
            get {
                object obj = ResourceManager.GetObject("cut_Dark", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }

        internal static System.Drawing.Bitmap cut_Light {
            get {
                object obj = ResourceManager.GetObject("cut_Light", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }

        internal static System.Drawing.Bitmap fontcolor_Dark {
            get {
                object obj = ResourceManager.GetObject("fontcolor_Dark", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }

        internal static System.Drawing.Bitmap fontcolor_Light {
            get {
                object obj = ResourceManager.GetObject("fontcolor_Light", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }

        internal static System.Drawing.Bitmap paste_Dark {
            get {
                object obj = ResourceManager.GetObject("paste_Dark", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }

        internal static System.Drawing.Bitmap paste_Light {
            get {
                object obj = ResourceManager.GetObject("paste_Light", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }

        internal static System.Drawing.Bitmap property_transfer_dark {
            get {
                object obj = ResourceManager.GetObject("property_transfer_dark", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }

        internal static System.Drawing.Bitmap property_transfer_light {
            get {
                object obj = ResourceManager.GetObject("property_transfer_light", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }

        internal static System.Drawing.Bitmap redo_Dark {
            get {
                object obj = ResourceManager.GetObject("redo_Dark", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }

        internal static System.Drawing.Bitmap redo_Light {
            get {
                object obj = ResourceManager.GetObject("redo_Light", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }

        internal static System.Drawing.Bitmap undo_Dark {
            get {
                object obj = ResourceManager.GetObject("undo_Dark", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }

        internal static System.Drawing.Bitmap undo_Light {
            get {
                object obj = ResourceManager.GetObject("undo_Light", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
    }
}
