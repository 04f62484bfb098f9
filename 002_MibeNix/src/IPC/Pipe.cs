/*
 * Request and response message shapes. Each request gets a new 32-character hex GUID id without
 * hyphens by default, which a response can echo in its RequestId.
 */
using System;

namespace MibeNix.IPC
{
    public sealed class PipeRequest
    {
        public string RequestId { get; set; } = Guid.NewGuid().ToString("N");
        public string Type { get; set; }
        public string Name { get; set; }
        public string[] Args { get; set; }
    }

    public sealed class PipeResponse
    {
        public string RequestId { get; set; }
        public string Status { get; set; }
        public string Result { get; set; }     // stringified result
        public string Error { get; set; }
    }
}
