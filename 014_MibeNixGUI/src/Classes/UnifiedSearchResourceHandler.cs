/*
 * Captures the body of a response and publishes it to shared state. The handler gives CEF a filter
 * that copies each incoming chunk into the handler's buffer. When a main-frame load succeeds, the
 * buffer is decoded as UTF-8 and written into PririRexData on the UI thread. The buffer lives as
 * long as the handler and is shared by every filter it creates.
 */
using CefSharp.Handler;
using CefSharp;
using System.IO;
using System.Text;
using MibeNix.DataLib;

namespace MibeNix.GUI.Classes
{
    public class UnifiedSearchResourceHandler : ResourceRequestHandler
    {
        private readonly MemoryStream buffer = new MemoryStream();

        protected override IResponseFilter GetResourceResponseFilter(
            IWebBrowser chromiumWebBrowser,
            IBrowser browser,
            IFrame frame,
            IRequest request,
            IResponse response)
        {
            return new StreamResponseFilter(buffer);
        }

        protected override void OnResourceLoadComplete(
            IWebBrowser chromiumWebBrowser,
            IBrowser browser,
            IFrame frame,
            IRequest request,
            IResponse response,
            UrlRequestStatus status,
            long receivedContentLength)
        {
            // Sub-frame loads, and loads that did not succeed, leave PririRexData untouched.
            if (!frame.IsMain || status != UrlRequestStatus.Success)
            {
                return;
            }

            string body = Encoding.UTF8.GetString(buffer.ToArray());

            // Writes the shared state on the UI thread of Program.MainForm; Invoke blocks this CEF
            // thread until that finishes.
            Program.MainForm.Invoke(new System.Action(() =>
            {
                    PririRexData.dwChecked = true;
                    PririRexData.dwLastResult = body;
                    // An empty body is stored as "OK", so dwLastResult is never empty after a
                    // successful main-frame load.
                    if (body == "") { PririRexData.dwLastResult = "OK"; }
            }));
        }
    }

    public class StreamResponseFilter : IResponseFilter
    {
        private readonly Stream output;

        public StreamResponseFilter(Stream outputStream)
        {
            output = outputStream;
        }

        public bool InitFilter()
        {
            return true;
        }

        public FilterStatus Filter(
            Stream dataIn,
            out long dataInRead,
            Stream dataOut,
            out long dataOutWritten)
        {
            dataInRead = 0;
            dataOutWritten = 0;

            if (dataIn == null)
            {
                return FilterStatus.Done;
            }

            // The whole chunk is reported as consumed, while nothing is written to dataOut, so
            // dataOutWritten stays 0.
            dataInRead = dataIn.Length;
            dataIn.CopyTo(output);

            return FilterStatus.Done;
        }

        public void Dispose()
        {
            // output is owned by the handler
        }
    }
}
