using CefSharp;
using CefSharp.Handler;
using CefSharp.WinForms;
using System;

namespace MibeNix.GUI.Classes
{
    /// <summary>
    /// The browser on the main window, on the web UI (Program creates it).
    /// </summary>
    public static class CefSettingsCallbacks
    {
        public static ChromiumWebBrowser cefMain;
    }

    /// <summary>
    /// Hands the dark web scanner's unified-search requests to UnifiedSearchResourceHandler, which
    /// keeps their answer, and every other request to CustomResourceRequestHandler, which adds the
    /// headers to those for the web UI.
    /// </summary>
    public class BrowserRequestHandler : RequestHandler
    {
        protected override IResourceRequestHandler GetResourceRequestHandler(IWebBrowser chromiumWebBrowser, IBrowser browser, IFrame frame, IRequest request, bool isNavigation, bool isDownload, string requestInitiator, ref bool disableDefaultHandling)
        {
            if (request.Url.IndexOf("/unifiedsearch/", StringComparison.OrdinalIgnoreCase) >= 0)
                return new UnifiedSearchResourceHandler();
            return new CustomResourceRequestHandler();
        }
    }
}
