namespace BeldaZoTree.Properties {
    using System;
    
    /// <summary>
    ///   A strongly-typed resource class, for looking up localized strings, etc.
    /// </summary>
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    internal class Resources {
        
        private static global::System.Resources.ResourceManager resourceMan;
        
        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    resourceMan = new global::System.Resources.ResourceManager("BeldaZoTree.Properties.Resources", typeof(Resources).Assembly);
                }
                return resourceMan;
            }
        }
        
        internal static System.Drawing.Bitmap add {
            get { return (System.Drawing.Bitmap)ResourceManager.GetObject("add"); }
        }
        
        internal static System.Drawing.Bitmap cat_add {
            get { return (System.Drawing.Bitmap)ResourceManager.GetObject("cat_add"); }
        }
        
        internal static System.Drawing.Bitmap checkbox_no {
            get { return (System.Drawing.Bitmap)ResourceManager.GetObject("checkbox_no"); }
        }
        
        internal static System.Drawing.Bitmap checkbox_yes {
            get { return (System.Drawing.Bitmap)ResourceManager.GetObject("checkbox_yes"); }
        }
        
        internal static System.Drawing.Bitmap delete {
            get { return (System.Drawing.Bitmap)ResourceManager.GetObject("delete"); }
        }
        
        internal static System.Drawing.Bitmap delete1 {
            get { return (System.Drawing.Bitmap)ResourceManager.GetObject("delete1"); }
        }
        
        internal static System.Drawing.Bitmap edit {
            get { return (System.Drawing.Bitmap)ResourceManager.GetObject("edit"); }
        }
    }
}
