// STAND-IN for CefSharp (Chromium embedded in Windows Forms), which does not run here; no renderer
// is rebuilt. ChromiumWebBrowser is a plain control that shows the address it was given. Loading it
// makes the page request through the handlers the program gave it (GetResourceRequestHandler,
// OnBeforeResourceLoad with its headers, OnResourceResponse, the response filter,
// OnResourceLoadComplete) and shows the text that came back; EvaluateScriptAsync records the script
// (shown under the page, printed on the console, kept in Scripts) and answers success. Each load
// prints its address and status on the console.
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.IO;
using System.Net;
using System.Threading.Tasks;
using System.Windows.Forms;

namespace CefSharp
{
    public enum CefReturnValue { Cancel, Continue, ContinueAsync }
    public enum FilterStatus { NeedMoreData, Error, Done }
    public enum UrlRequestStatus { Unknown, Success, IoPending, Canceled, Failed }

    public interface IWebBrowser { string Address { get; } }
    public interface IBrowser { }
    public interface IFrame { bool IsMain { get; } }
    public interface IRequestCallback { }
    public interface IResourceHandler { }

    public interface IRequest
    {
        string Url { get; set; }
        NameValueCollection Headers { get; set; }
        void SetHeaderByName(string name, string value, bool overwrite);
    }

    public interface IResponse
    {
        int StatusCode { get; }
        string MimeType { get; }
    }

    public interface IResponseFilter : IDisposable
    {
        bool InitFilter();
        FilterStatus Filter(Stream dataIn, out long dataInRead, Stream dataOut, out long dataOutWritten);
    }

    public interface IResourceRequestHandler
    {
        IResourceHandler GetResourceHandler(IWebBrowser chromiumWebBrowser, IBrowser browser, IFrame frame, IRequest request);
        CefReturnValue OnBeforeResourceLoad(IWebBrowser chromiumWebBrowser, IBrowser browser, IFrame frame, IRequest request, IRequestCallback callback);
        bool OnResourceResponse(IWebBrowser chromiumWebBrowser, IBrowser browser, IFrame frame, IRequest request, IResponse response);
        IResponseFilter GetResourceResponseFilter(IWebBrowser chromiumWebBrowser, IBrowser browser, IFrame frame, IRequest request, IResponse response);
        void OnResourceLoadComplete(IWebBrowser chromiumWebBrowser, IBrowser browser, IFrame frame, IRequest request, IResponse response, UrlRequestStatus status, long receivedContentLength);
    }

    public interface IRequestHandler
    {
        IResourceRequestHandler GetResourceRequestHandler(IWebBrowser chromiumWebBrowser, IBrowser browser, IFrame frame, IRequest request, bool isNavigation, bool isDownload, string requestInitiator, ref bool disableDefaultHandling);
    }

    public class JavascriptResponse
    {
        public bool Success { get; set; }
        public string Message { get; set; }
        public object Result { get; set; }
    }

    public abstract class CefSettingsBase
    {
        public string CachePath { get; set; }
    }

    public static class Cef
    {
        public static bool IsInitialized { get; private set; }

        public static bool Initialize(CefSettingsBase settings)
        {
            if (IsInitialized) return false;
            if (!string.IsNullOrEmpty(settings.CachePath)) Directory.CreateDirectory(settings.CachePath);
            return IsInitialized = true;
        }

        public static void Shutdown() => IsInitialized = false;
    }

    sealed class Frame : IFrame, IBrowser
    {
        /// <summary>
        /// Every request in this stub comes from this one frame, which always reports itself as the
        /// main frame, unlike CefSharp, where requests from subframes give false.
        /// </summary>
        public bool IsMain => true;
    }

    sealed class Request : IRequest
    {
        public string Url { get; set; }
        public NameValueCollection Headers { get; set; } = new NameValueCollection();

        public void SetHeaderByName(string name, string value, bool overwrite)
        {
            if (overwrite || Headers[name] == null) Headers[name] = value;
        }
    }

    sealed class Response : IResponse
    {
        public int StatusCode { get; set; }
        public string MimeType { get; set; }
    }
}

namespace CefSharp.Handler
{
    public class RequestHandler : IRequestHandler
    {
        IResourceRequestHandler IRequestHandler.GetResourceRequestHandler(IWebBrowser chromiumWebBrowser, IBrowser browser, IFrame frame, IRequest request, bool isNavigation, bool isDownload, string requestInitiator, ref bool disableDefaultHandling)
            => GetResourceRequestHandler(chromiumWebBrowser, browser, frame, request, isNavigation, isDownload, requestInitiator, ref disableDefaultHandling);

        protected virtual IResourceRequestHandler GetResourceRequestHandler(IWebBrowser chromiumWebBrowser, IBrowser browser, IFrame frame, IRequest request, bool isNavigation, bool isDownload, string requestInitiator, ref bool disableDefaultHandling) => null;
    }

    public class ResourceRequestHandler : IResourceRequestHandler
    {
        IResourceHandler IResourceRequestHandler.GetResourceHandler(IWebBrowser chromiumWebBrowser, IBrowser browser, IFrame frame, IRequest request)
            => GetResourceHandler(chromiumWebBrowser, browser, frame, request);
        CefReturnValue IResourceRequestHandler.OnBeforeResourceLoad(IWebBrowser chromiumWebBrowser, IBrowser browser, IFrame frame, IRequest request, IRequestCallback callback)
            => OnBeforeResourceLoad(chromiumWebBrowser, browser, frame, request, callback);
        bool IResourceRequestHandler.OnResourceResponse(IWebBrowser chromiumWebBrowser, IBrowser browser, IFrame frame, IRequest request, IResponse response)
            => OnResourceResponse(chromiumWebBrowser, browser, frame, request, response);
        IResponseFilter IResourceRequestHandler.GetResourceResponseFilter(IWebBrowser chromiumWebBrowser, IBrowser browser, IFrame frame, IRequest request, IResponse response)
            => GetResourceResponseFilter(chromiumWebBrowser, browser, frame, request, response);
        void IResourceRequestHandler.OnResourceLoadComplete(IWebBrowser chromiumWebBrowser, IBrowser browser, IFrame frame, IRequest request, IResponse response, UrlRequestStatus status, long receivedContentLength)
            => OnResourceLoadComplete(chromiumWebBrowser, browser, frame, request, response, status, receivedContentLength);

        protected virtual IResourceHandler GetResourceHandler(IWebBrowser chromiumWebBrowser, IBrowser browser, IFrame frame, IRequest request) => null;
        protected virtual CefReturnValue OnBeforeResourceLoad(IWebBrowser chromiumWebBrowser, IBrowser browser, IFrame frame, IRequest request, IRequestCallback callback) => CefReturnValue.Continue;
        protected virtual bool OnResourceResponse(IWebBrowser chromiumWebBrowser, IBrowser browser, IFrame frame, IRequest request, IResponse response) => false;
        protected virtual IResponseFilter GetResourceResponseFilter(IWebBrowser chromiumWebBrowser, IBrowser browser, IFrame frame, IRequest request, IResponse response) => null;
        protected virtual void OnResourceLoadComplete(IWebBrowser chromiumWebBrowser, IBrowser browser, IFrame frame, IRequest request, IResponse response, UrlRequestStatus status, long receivedContentLength) { }
    }
}

namespace CefSharp.WinForms
{
    public class CefSettings : CefSettingsBase { }

    public class ChromiumWebBrowser : Panel, IWebBrowser
    {
        readonly TextBox view = new TextBox { Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Both, Dock = DockStyle.Fill };
        readonly Frame frame = new Frame();
        string page = "";

        public ChromiumWebBrowser(string address)
        {
            Address = address;
            Controls.Add(view);
            Display(null);
        }

        public string Address { get; private set; }
        public IRequestHandler RequestHandler { get; set; }
        /// <summary>The scripts evaluated in the page, in order.</summary>
        public List<string> Scripts { get; } = new List<string>();
        /// <summary>The text of the last load (after the response filter, when one was given).</summary>
        public string PageText => page;

        public void Load(string url)
        {
            Address = url;
            Task.Run(() => Fetch(url));
        }

        protected override void OnHandleCreated(EventArgs e)
        {
            base.OnHandleCreated(e);
            Load(Address);
        }

        /// <summary>Reloads the page.</summary>
        public override void Refresh()
        {
            base.Refresh();
            Load(Address);
        }

        public Task<JavascriptResponse> EvaluateScriptAsync(string script, TimeSpan? timeout = null)
        {
            lock (Scripts) Scripts.Add(script);
            Console.WriteLine("EvaluateScriptAsync: " + script);
            Display(null);
            // The script is never run, so Result is always null and the timeout is ignored, unlike
            // CefSharp, which returns the script's value and applies the timeout.
            return Task.FromResult(new JavascriptResponse { Success = true });
        }

        public async Task<T> EvaluateScriptAsync<T>(string script, TimeSpan? timeout = null)
            => (T)(await EvaluateScriptAsync(script, timeout)).Result;

        void Fetch(string url)
        {
            var request = new Request { Url = url };
            bool disableDefault = false;
            var handler = RequestHandler?.GetResourceRequestHandler(this, frame, frame, request, true, false, null, ref disableDefault);
            // Only Cancel stops the load, so ContinueAsync goes on at once here, unlike CefSharp,
            // which waits for the callback to continue the request.
            if (handler?.OnBeforeResourceLoad(this, frame, frame, request, null) == CefReturnValue.Cancel) { Display("(load cancelled)"); return; }
            var response = new Response();
            byte[] body;
            try
            {
                var web = (HttpWebRequest)WebRequest.Create(request.Url);
                foreach (string name in request.Headers) web.Headers[name] = request.Headers[name];
                HttpWebResponse answer;
                try { answer = (HttpWebResponse)web.GetResponse(); }
                catch (WebException ex) when (ex.Response != null) { answer = (HttpWebResponse)ex.Response; }
                using (answer)
                using (var copy = new MemoryStream())
                {
                    answer.GetResponseStream().CopyTo(copy);
                    body = copy.ToArray();
                    response.StatusCode = (int)answer.StatusCode;
                    response.MimeType = answer.ContentType;
                }
            }
            catch (Exception ex)
            {
                Console.WriteLine($"Load {url}: {ex.Message}");
                Display("(load failed: " + ex.Message + ")");
                handler?.OnResourceLoadComplete(this, frame, frame, request, response, UrlRequestStatus.Failed, 0);
                return;
            }
            // The returned value is ignored here, while in CefSharp returning true after changing
            // the request restarts it.
            handler?.OnResourceResponse(this, frame, frame, request, response);
            var filter = handler?.GetResourceResponseFilter(this, frame, frame, request, response);
            if (filter != null && filter.InitFilter())
            {
                using (var output = new MemoryStream())
                {
                    // The filter is called once with the whole body, and its status and byte
                    // counts are ignored, unlike CefSharp, which feeds the body in chunks and
                    // calls again while NeedMoreData is returned.
                    filter.Filter(new MemoryStream(body), out _, output, out _);
                    body = output.ToArray();
                }
            }
            Console.WriteLine($"Load {url}: {response.StatusCode}");
            Display(System.Text.Encoding.UTF8.GetString(body));
            handler?.OnResourceLoadComplete(this, frame, frame, request, response, UrlRequestStatus.Success, body.Length);
        }

        void Display(string text)
        {
            if (text != null) page = text;
            string shown;
            lock (Scripts) shown = Address + Environment.NewLine + Environment.NewLine + page + Environment.NewLine + string.Join(Environment.NewLine, Scripts.ConvertAll(s => "> " + s));
            if (!IsHandleCreated) view.Text = shown;
            else BeginInvoke(new Action(() => view.Text = shown));
        }
    }
}
