/*
 * Defines the shape of a ping reply for a JSON deserializer to fill. PingResponse wraps a status,
 * a timestamp and a PingDeviceInfo, which carries a license, arrays of Blacklist and Publisher
 * entries, and policy switches. Nullable bools and ints let a missing key stay null instead of
 * reading as false or 0. Reference-typed members stay null when their keys are absent.
 */
namespace MibeNix.DataLib
{
    public class PingResponse
    {
        public string Status { get; set; }
        public PingDeviceInfo Device { get; set; }
        public long Timestamp { get; set; }
    }

    public class PingDeviceInfo
    {
        public string device_id { get; set; }
        public bool active { get; set; }

        public string version { get; set; }
        public string device_name { get; set; }

        /// <summary>
        /// Nullable, so a missing key gives null, which is kept apart from an explicit false or 0.
        /// </summary>
        public bool? uninstall { get; set; }
        public int? anydesk { get; set; }

        /// <summary>
        /// blacklist is an array, while device_whitelist is a single string, so the two need
        /// different handling.
        /// </summary>
        public Blacklist[] blacklist { get; set; }
        public string device_whitelist { get; set; }

        public string ip { get; set; }
        public bool process_watcher { get; set; }
        /// <summary>
        /// Typed as object, so it holds whatever the payload puts there. Callers must check its
        /// runtime type before using it as a number or text.
        /// </summary>
        public object process_timer { get; set; }
        public bool dns_server { get; set; }
        public string primary_dns { get; set; }
        public string secondary_dns { get; set; }
        public bool device_blocked { get; set; }
        public license license { get; set; }
        public string[] whitelisted_processes { get; set; }
        public Publisher[] whitelisted_publishers { get; set; }
        public bool? force_install_protection { get; set; } 
        public bool? force_no_install_protection { get; set; } 
        public int? security_code { get; set; }
        public long timestamp { get; set; }
    }
    public class license
    {
        public string type { get; set; }
        public bool? expired { get; set; }
    }

    public class Blacklist
    {
        public string application { get; set; }
        /// <summary>
        /// Each of these is one string rather than an array, so any list inside keeps whatever
        /// format the payload uses.
        /// </summary>
        public string processes { get; set; }
        public string hardcoded { get; set; }
        public string paths { get; set; }
        public string domains { get; set; }
        public bool blocked { get; set; }
        public string rules { get; set; }
        public string subject { get; set; }
        public string thumbprint { get; set; }
        public string serial { get; set; }
    }

    public class Publisher
    {
        public string name { get; set; }
        public string thumbprint { get; set; }
        public string serial { get; set; }
        /// <summary>
        /// Despite the plural name, this is a single string.
        /// </summary>
        public string issuer_thumbprints { get; set; }
        public bool blocked { get; set; }    
        public string signer_name { get; set; }
        public string signer_name_verified { get; set; }
    }
}
