/*
 * Hosts a CEF browser inside a borderless XFormBase and lets the page's outer edges act as the
 * form's resize border. Construction builds restricted browser settings and a window-procedure
 * delegate. Once the browser reports initialization, OnInitialized raises Initialized and installs
 * that delegate as the procedure of the browser's first child window. The delegate hit-tests mouse
 * moves and left presses against the owner's EdgeThickness, shows resize cursors and starts native
 * resizes; it passes every other message to the saved original procedure. ZoomLevel presents CEF's
 * logarithmic zoom level as a plain factor.
 */
using System;
using System.Drawing;
using System.IO;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Zenvitor.Infrastructure.Extension;
using RenraRix.Util.NativeMethod;
using RenraRix.Control.FormEx;
using CefSharp;
using CefSharp.WinForms;
using Form = System.Windows.Forms.Form;

namespace RenraRix.Component.X.Controls
{
    internal class XWebView : WebView
    {
        /// <summary>
        /// True unless both devtools pak files are present in the startup folder. It is computed
        /// once, in the static constructor.
        /// </summary>
        private static readonly bool DeveloperToolsDisabled;

        private readonly XFormBase _ownerForm;

        private IntPtr _oldWndProc;

        /// <summary>
        /// Kept in a field so the delegate stays alive while native code holds a pointer to it. A
        /// collected delegate would break the subclassed window.
        /// </summary>
        private readonly NativeMethods.WndProc _wndProc;

        public readonly XJavaScript XJavaScript;

        public IntPtr BrowserHandle
        {
            get { return GetBrowserHandle(); }
        }

        /// <summary>
        /// CEF zoom levels are powers of 1.2: level 0 is factor 1, level 1 is 1.2, and setting 1.44
        /// stores level 2. Before initialization the getter reports 1 and the setter does nothing.
        /// </summary>
        public new double ZoomLevel
        {
            get
            {
                if (!IsBrowserInitialized)
                {
                    return 1;
                }

                return Math.Pow(1.2, base.ZoomLevel);
            }
            set
            {
                if (IsBrowserInitialized)
                {
                    base.ZoomLevel = Math.Log(value, 1.2);
                    Refresh();
                }
            }
        }

        static XWebView()
        {
            DeveloperToolsDisabled = !File.Exists(Path.Combine(Application.StartupPath, "devtools_resources.pak")) ||
                !File.Exists(Path.Combine(Application.StartupPath, "devtools_resources~.pak"));
        }

        public XWebView(XFormBase ownerForm) : this(ownerForm, string.Empty)
        {
        }

        /// <summary>
        /// The settings turn off drag-drop, both caches, history and tab-to-links while allowing
        /// fullscreen. Dev tools follow the static flag.
        /// </summary>
        public XWebView(XFormBase ownerForm, string address) : this(ownerForm, address, new BrowserSettings
        {
            DragDropDisabled = true,
            DeveloperToolsDisabled = DeveloperToolsDisabled,
            ApplicationCacheDisabled = true,
            PageCacheDisabled = true,
            HistoryDisabled = true,
            FullscreenEnabled = true,
            TabToLinksDisabled = true
        })
        {
        }

        public XWebView(XFormBase ownerForm, string address, BrowserSettings settings) : base(address, settings)
        {
            _ownerForm = ownerForm;

            DoubleBuffered = ResizeRedraw = true;

            XJavaScript = new XJavaScript(this);

            // Resize handling runs only while the owner is in Normal state, so a maximized form
            // has no resize edges.
            _wndProc = (hWnd, msg, wParam, lParam) =>
            {
                if ((msg == (int)NativeMethods.WindowsMessages.WM_MOUSEMOVE ||
                    msg == (int)NativeMethods.WindowsMessages.WM_LBUTTONDOWN) &&
                    _ownerForm.WindowState == FormWindowState.Normal)
                {
                    // lParam holds client coordinates: X in the low word, Y in the high word.
                    var pos = new Point((int)lParam & 0xFFFF, ((int)lParam >> 16) & 0xFFFF);
                    var ht = NativeMethods.HitTests.HTCLIENT;
                    // Corners come from combining a side band with the top or bottom band. With
                    // EdgeThickness 5 and width 800, a point at x 797, y 2 is HTTOPRIGHT.
                    if (pos.X < _ownerForm.EdgeThickness.Left)
                    {
                        if (pos.Y < _ownerForm.EdgeThickness.Top)
                        {
                            ht = NativeMethods.HitTests.HTTOPLEFT;
                        }
                        else if (pos.Y >= ClientSize.Height - _ownerForm.EdgeThickness.Bottom)
                        {
                            ht = NativeMethods.HitTests.HTBOTTOMLEFT;
                        }
                        else
                        {
                            ht = NativeMethods.HitTests.HTLEFT;
                        }
                    }
                    else if (pos.X >= ClientSize.Width - _ownerForm.EdgeThickness.Right)
                    {
                        if (pos.Y < _ownerForm.EdgeThickness.Top)
                        {
                            ht = NativeMethods.HitTests.HTTOPRIGHT;
                        }
                        else if (pos.Y >= ClientSize.Height - _ownerForm.EdgeThickness.Bottom)
                        {
                            ht = NativeMethods.HitTests.HTBOTTOMRIGHT;
                        }
                        else
                        {
                            ht = NativeMethods.HitTests.HTRIGHT;
                        }
                    }
                    else if (pos.Y < _ownerForm.EdgeThickness.Top)
                    {
                        ht = NativeMethods.HitTests.HTTOP;
                    }
                    else if (pos.Y >= ClientSize.Height - _ownerForm.EdgeThickness.Bottom)
                    {
                        ht = NativeMethods.HitTests.HTBOTTOM;
                    }
                    // Carves client areas out of the border so clicks there reach the page. One is
                    // the top edge within 104 zoom-scaled pixels of the right side; the other is
                    // the right edge above 26 scaled pixels. At zoom 1 and width 800, a point at x
                    // 700, y 2 stays HTCLIENT.
                    if ((pos.X >= ClientSize.Width - 8.0 * 13.0 * ZoomLevel &&
                        pos.Y < _ownerForm.EdgeThickness.Top) ||
                        (pos.Y < 26.0 * ZoomLevel && pos.X >= ClientSize.Width - _ownerForm.EdgeThickness.Right))
                    {
                        ht = NativeMethods.HitTests.HTCLIENT;
                    }
                    switch (msg)
                    {
                        case (int)NativeMethods.WindowsMessages.WM_MOUSEMOVE:
                            // Only border positions change the cursor, and the change is posted to
                            // the owner's thread.
                            if (ht != NativeMethods.HitTests.HTCLIENT)
                            {
                                _ownerForm.BeginInvokeIfRequired(new Action<NativeMethods.HitTests>(args =>
                                {
                                    switch (args)
                                    {
                                        case NativeMethods.HitTests.HTLEFT:
                                        case NativeMethods.HitTests.HTRIGHT:
                                            Cursor = Cursors.SizeWE;
                                            break;
                                        case NativeMethods.HitTests.HTTOP:
                                        case NativeMethods.HitTests.HTBOTTOM:
                                            Cursor = Cursors.SizeNS;
                                            break;
                                        case NativeMethods.HitTests.HTTOPLEFT:
                                        case NativeMethods.HitTests.HTBOTTOMRIGHT:
                                            Cursor = Cursors.SizeNWSE;
                                            break;
                                        case NativeMethods.HitTests.HTTOPRIGHT:
                                        case NativeMethods.HitTests.HTBOTTOMLEFT:
                                            Cursor = Cursors.SizeNESW;
                                            break;
                                        default:
                                            ResetCursor();
                                            break;
                                    }
                                }), ht);
                            }
                            break;
                        case (int)NativeMethods.WindowsMessages.WM_LBUTTONDOWN:
                            if (ht != NativeMethods.HitTests.HTCLIENT)
                            {
                                _ownerForm.BeginInvokeIfRequired(new Action<NativeMethods.HitTests>(args =>
                                {
                                    // Releasing capture and sending WM_NCLBUTTONDOWN with the edge
                                    // code makes Windows run its own resize loop from that edge.
                                    NativeMethods.ReleaseCapture();
                                    NativeMethods.SendMessage(new HandleRef(_ownerForm, _ownerForm.Handle),
                                        (int)NativeMethods.WindowsMessages.WM_NCLBUTTONDOWN,
                                        (IntPtr)(int)args, IntPtr.Zero);
                                }), ht);

                                // Returning zero swallows the press, so the page never sees a
                                // click on the border.
                                return IntPtr.Zero;
                            }
                            break;
                    }
                }
                // Every message not consumed above goes to the original procedure saved in
                // OnInitialized.
                return NativeMethods.CallWindowProc(_oldWndProc, hWnd, msg, wParam, lParam);
            };
        }

        ~XWebView()
        {
            Dispose(false);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                XJavaScript.Dispose();
            }
            base.Dispose(disposing);
        }

        protected override CreateParams CreateParams
        {
            get
            {
                var createParams = base.CreateParams;
                // Without WS_CLIPSIBLINGS, the browser host does not clip out overlapping sibling
                // controls when it paints.
                createParams.Style &= ~(int)NativeMethods.WindowStyles.WS_CLIPSIBLINGS;
                return createParams;
            }
        }

        public event EventHandler Initialized;

        public override void OnInitialized()
        {
            base.OnInitialized();

            // Copying the handler to a local before the null test avoids a race with a subscriber
            // that removes itself.
            var initialized = Initialized;
            if (initialized != null)
            {
                initialized(this, EventArgs.Empty);
            }

            // GetWindow with command 5 (GW_CHILD) fetches the first child of the browser window,
            // whose messages are then intercepted. If no child exists yet, no subclassing happens.
            var hWnd = NativeMethods.GetWindow(GetBrowserHandle(), 5);
            if (hWnd != IntPtr.Zero)
            {
                // SetWindowLong returns the previous procedure, which is stored so the delegate
                // can chain to it.
                _oldWndProc = NativeMethods.SetWindowLong(new HandleRef(null, hWnd),
                    (int)NativeMethods.WNDPROCIndex.GWLP_WNDPROC, _wndProc);
            }
        }
    }
}
