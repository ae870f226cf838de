/*
 * Declares Win32 functions, constants and a struct for dragging and resizing a borderless window,
 * replacing a window procedure, slide animation, per-monitor DPI, saving and restoring window
 * placement, and setting the desktop wallpaper.
 */
using System;
using System.Drawing;
using System.Runtime.InteropServices;

namespace RenraRix.Util.NativeMethod
{
    /// <summary>
    /// user32, shcore and shell imports (Windows only).
    /// </summary>
    internal static class NativeMethods
    {
        /// <summary>
        /// Hit-test codes; sent as wParam with WM_NCLBUTTONDOWN after ReleaseCapture, they make the
        /// system start a move (HTCAPTION) or a resize from that edge or corner.
        /// </summary>
        public enum HitTests
        {
            HTCLIENT = 1,
            HTCAPTION = 2,
            HTLEFT = 10,
            HTRIGHT = 11,
            HTTOP = 12,
            HTTOPLEFT = 13,
            HTTOPRIGHT = 14,
            HTBOTTOM = 15,
            HTBOTTOMLEFT = 16,
            HTBOTTOMRIGHT = 17
        }

        public enum WindowsMessages
        {
            WM_NCLBUTTONDOWN = 0x00A1,
            WM_MOUSEMOVE = 0x0200,
            WM_LBUTTONDOWN = 0x0201
        }

        public enum WNDPROCIndex
        {
            /// <summary>
            /// Index for SetWindowLong that replaces the window procedure; the old procedure it
            /// returns is what CallWindowProc needs to pass messages on.
            /// </summary>
            GWLP_WNDPROC = -4
        }

        public enum WindowStyles
        {
            WS_CLIPSIBLINGS = 0x04000000
        }

        public enum AnimateWindowConsts
        {
            AW_VER_NEGATIVE = 0x00000008,
            AW_HIDE = 0x00010000,
            AW_SLIDE = 0x00040000
        }

        /// <summary>
        /// Must match WINDOWPLACEMENT field by field, and Length must be set to the struct's size
        /// before either call. Rectangle stands in for RECT, so NormalPosition.Width and Height
        /// hold the right and bottom edges, not sizes.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]
        public struct ManagedWindowPlacement
        {
            public int Length;
            public int Flags;
            public int ShowCmd;
            public Point MinPosition;
            public Point MaxPosition;
            public Rectangle NormalPosition;
        }

        /// <summary>
        /// An instance handed to SetWindowLong must stay referenced while it is installed, or the
        /// garbage collector can free the delegate the window still calls.
        /// </summary>
        public delegate IntPtr WndProc(IntPtr hWnd, int msg, IntPtr wParam, IntPtr lParam);

        public const int SPI_SETDESKWALLPAPER = 0x0014;

        [DllImport("user32.dll")]
        public static extern bool ReleaseCapture();

        [DllImport("user32.dll")]
        public static extern IntPtr SendMessage(HandleRef hWnd, int msg, IntPtr wParam, IntPtr lParam);

        [DllImport("user32.dll")]
        public static extern IntPtr CallWindowProc(IntPtr lpPrevWndFunc, IntPtr hWnd, int msg, IntPtr wParam, IntPtr lParam);

        [DllImport("user32.dll")]
        public static extern IntPtr GetWindow(IntPtr hWnd, int uCmd);

        [DllImport("user32.dll")]
        public static extern IntPtr SetWindowLong(HandleRef hWnd, int nIndex, WndProc dwNewLong);

        [DllImport("user32.dll")]
        public static extern bool AnimateWindow(HandleRef hWnd, int dwTime, int dwFlags);

        [DllImport("user32.dll")]
        public static extern IntPtr MonitorFromWindow(IntPtr hwnd, uint dwFlags);

        [DllImport("shcore.dll")]
        public static extern int GetDpiForMonitor(IntPtr hmonitor, int dpiType, out uint dpiX, out uint dpiY);

        [DllImport("shcore.dll")]
        public static extern int SetProcessDpiAwareness(int value);

        [DllImport("user32.dll")]
        public static extern bool SetProcessDPIAware();

        [DllImport("user32.dll")]
        public static extern bool GetWindowPlacement(IntPtr hWnd, ref ManagedWindowPlacement lpwndpl);

        [DllImport("user32.dll")]
        public static extern bool SetWindowPlacement(IntPtr hWnd, ref ManagedWindowPlacement lpwndpl);

        /// <summary>
        /// With SPI_SETDESKWALLPAPER, pvParam is the image path; CharSet.Unicode binds the wide
        /// entry point, so paths keep non-ASCII characters.
        /// </summary>
        [DllImport("user32.dll", CharSet = CharSet.Unicode)]
        public static extern bool SystemParametersInfo(int uiAction, int uiParam, string pvParam, int fWinIni);
    }
}
