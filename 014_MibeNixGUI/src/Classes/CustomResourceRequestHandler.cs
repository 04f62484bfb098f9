/*
 * Adjusts outgoing browser requests aimed at the web UI. For any URL containing Env.ActiveWebUIUrl
 * it adds two identifying headers and strips the conditional cache headers. Every other request,
 * and all responses, are left for the browser to handle as usual.
 */
using MibeNix.Custom;
using MibeNix.DataLib;
using MibeNix.GUI.Models;
using CefSharp.Handler;
using CefSharp;
using System;
using System.Collections.Specialized;
using System.IO;
using System.Linq;
using System.Windows.Forms;

namespace MibeNix.GUI.Classes
{
    public class CustomResourceRequestHandler : ResourceRequestHandler
    {
        MemoryStream responseStream = new MemoryStream();

        protected override IResourceHandler GetResourceHandler(IWebBrowser chromiumWebBrowser, IBrowser browser, IFrame frame, IRequest request)
        {
            return null;
        }

        protected override CefReturnValue OnBeforeResourceLoad(IWebBrowser chromiumWebBrowser, IBrowser browser, IFrame frame, IRequest request, IRequestCallback callback)
        {
            // This is a substring match, so the address may appear anywhere in the URL.
            if (request.Url.Contains(Env.ActiveWebUIUrl))
            {
                request.SetHeaderByName("X-api-key", "YOUR_API_KEY", true);
                request.SetHeaderByName("X-client", Data.Client, true);
                // The headers are read after both SetHeaderByName calls, so assigning the edited
                // collection back keeps those two headers as well as the removals.
                NameValueCollection headers = request.Headers;
                // Without these headers the server cannot answer 304 Not Modified and has to send
                // the full body.
                if (headers.AllKeys.Contains("If-Modified-Since"))
                {
                    headers.Remove("If-Modified-Since");
                }
                if (headers.AllKeys.Contains("If-None-Match"))
                {
                    headers.Remove("If-None-Match");
                }
                request.Headers = headers;
            }
            return CefReturnValue.Continue;
        }

        protected override bool OnResourceResponse(IWebBrowser chromiumWebBrowser, IBrowser browser, IFrame frame, IRequest request, IResponse response)
        {            
            return false;
        }

        protected override IResponseFilter GetResourceResponseFilter(IWebBrowser chromiumWebBrowser, IBrowser browser, IFrame frame, IRequest request, IResponse response)
        {
            return null;
        }
    }
}
