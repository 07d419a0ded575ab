namespace LightLossFactorForm.Properties {
    // Strongly typed access to Properties/Resources.resx (blank placeholder images).
    internal class Resources {
        private static global::System.Resources.ResourceManager resourceMan;

        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (resourceMan == null)
                    resourceMan = new global::System.Resources.ResourceManager("LightLossFactorForm.Properties.Resources", typeof(Resources).Assembly);
                return resourceMan;
            }
        }

        internal static global::System.Drawing.Bitmap unchecked_gray {
            get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("unchecked_gray"); }
        }

        internal static global::System.Drawing.Bitmap _checked {
            get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("_checked"); }
        }

        internal static global::System.Drawing.Bitmap _unchecked {
            get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("_unchecked"); }
        }

        internal static global::System.Drawing.Bitmap checked_14 {
            get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("checked_14"); }
        }
    }
}
