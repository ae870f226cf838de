using System.Windows.Forms;
using RenraRix.Component.X.Controls;

namespace RenraRix.Control.FormEx
{
    /// <summary>
    /// A window that shows a page: the web view fills it, and the page reaches the window through
    /// the bound XJsObject. EdgeThickness is the border where the mouse resizes the window.
    /// </summary>
    internal class XFormBase : Form
    {
        public XFormBase()
        {
            EdgeThickness = new Padding(4);
            XWebView = new XWebView(this) { Dock = DockStyle.Fill };
            XWebView.RegisterJsObject(XJsObject.DefaultObject, new XJsObject(this));
            Controls.Add(XWebView);
        }

        public Padding EdgeThickness { get; set; }

        public XWebView XWebView { get; private set; }
    }
}
