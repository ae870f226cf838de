using System;
using RenraRix.Util.Extension;

namespace RenraRix.Component.X.Controls
{
    /// <summary>
    /// Answers the page by running name(value as JSON) in it.
    /// </summary>
    internal class XJavaScript : IDisposable
    {
        private readonly XWebView _webView;
        private volatile bool _disposed;

        public XJavaScript(XWebView webView)
        {
            _webView = webView;
        }

        public void CallWebkit(string name, object value)
        {
            if (_disposed)
            {
                return;
            }
            _webView.ExecuteScript(string.Format("{0}({1})", name, value.ToJson()));
        }

        public void Dispose()
        {
            _disposed = true;
        }
    }

    /// <summary>
    /// What the page calls on the bound object.
    /// </summary>
    internal interface IWebBrowserEventHandler
    {
        void PowerSuperCall(string strParam);

        string GetParam(string strParam);

        string GetLanguage(string strParam, bool isAttribute);
    }

    /// <summary>
    /// An error answer to the page: status 0 and the message.
    /// </summary>
    internal class ReturnErrorFormat<T>
    {
        public ReturnErrorFormat(T message)
        {
            Message = message;
        }

        public int Status { get { return 0; } }

        public T Message { get; private set; }
    }
}
