using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Globalization;
using System.Resources;

namespace RenraRix.Properties
{
    [GeneratedCode("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0")]
    [DebuggerNonUserCode]
    internal class Resources
    {
        private static ResourceManager resourceMan;
        private static CultureInfo resourceCulture;

        internal Resources()
        {
        }

        [EditorBrowsable(EditorBrowsableState.Advanced)]
        internal static ResourceManager ResourceManager
        {
            get
            {
                if (resourceMan == null)
                {
                    resourceMan = new ResourceManager("RenraRix.Properties.Resources", typeof(Resources).Assembly);
                }
                return resourceMan;
            }
        }

        [EditorBrowsable(EditorBrowsableState.Advanced)]
        internal static CultureInfo Culture
        {
            get { return resourceCulture; }
            set { resourceCulture = value; }
        }

        internal static Bitmap FlagOk
        {
            get { return (Bitmap) ResourceManager.GetObject("FlagOk", resourceCulture); }
        }

        internal static string index
        {
            get { return ResourceManager.GetString("index", resourceCulture); }
        }

        internal static string message
        {
            get { return ResourceManager.GetString("message", resourceCulture); }
        }

        internal static Bitmap PptClose
        {
            get { return (Bitmap) ResourceManager.GetObject("PptClose", resourceCulture); }
        }

        internal static Bitmap PptMenu
        {
            get { return (Bitmap) ResourceManager.GetObject("PptMenu", resourceCulture); }
        }

        internal static Bitmap PptMenuSub
        {
            get { return (Bitmap) ResourceManager.GetObject("PptMenuSub", resourceCulture); }
        }
    }
}
