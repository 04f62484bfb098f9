// STAND-IN for WMI (System.Management), which Mono does not implement: the classes and members
// that this repository calls, answered from this machine. Win32_Processor comes from
// /proc/cpuinfo, Win32_NetworkAdapterConfiguration from /sys/class/net and the registry key where
// Windows keeps each adapter's name servers, Win32_UserAccount from /etc/passwd and
// /etc/machine-id; RegistryTreeChangeEvent watches a registry subtree.
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net.NetworkInformation;
using System.Security.Cryptography;
using System.Text;
using System.Text.RegularExpressions;
using Microsoft.Win32;

namespace System.Management
{
    public class ManagementException : SystemException
    {
        public ManagementException(string message) : base(message) { }
    }

    public class ConnectionOptions
    {
        public bool EnablePrivileges { get; set; }
    }

    public class ManagementScope
    {
        /// <summary>
        /// Both constructors ignore their arguments and Connect does nothing, so no connection
        /// error is raised here, unlike System.Management, where Connect throws when WMI on the
        /// named machine cannot be reached.
        /// </summary>
        public ManagementScope(string path) { }
        public ManagementScope(string path, ConnectionOptions options) { }
        public void Connect() { }
    }

    public class ObjectQuery
    {
        public ObjectQuery(string queryString) { QueryString = queryString; }
        public string QueryString { get; }
    }

    public class WqlEventQuery : ObjectQuery
    {
        public WqlEventQuery(string queryString) : base(queryString) { }
    }

    public class InvokeMethodOptions { }

    public class PropertyData
    {
        internal PropertyData(string name, object value) { Name = name; Value = value; }
        public string Name { get; }
        public object Value { get; set; }
    }

    public class PropertyDataCollection
    {
        readonly ManagementBaseObject owner;
        internal PropertyDataCollection(ManagementBaseObject owner) { this.owner = owner; }
        /// <summary>
        /// Asking for a property the object lacks gives a PropertyData whose Value is null, and
        /// setting that Value does not write back to the object; in System.Management an unknown
        /// name throws ManagementException, and setting Value changes the object's property.
        /// </summary>
        public PropertyData this[string name] => new PropertyData(name, owner[name]);
    }

    public class ManagementBaseObject : IDisposable
    {
        internal readonly Dictionary<string, object> Values = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
        public object this[string name]
        {
            // A missing property reads as null in this stub, while System.Management throws
            // ManagementException for a name the object does not have.
            get { Values.TryGetValue(name, out object v); return v; }
            set { Values[name] = value; }
        }
        public PropertyDataCollection Properties => new PropertyDataCollection(this);
        public void Dispose() { }
    }

    public class ManagementObject : ManagementBaseObject
    {
        internal string ClassName;

        static readonly Dictionary<string, string[]> MethodParameters = new Dictionary<string, string[]>
        {
            ["SetDNSServerSearchOrder"] = new[] { "DNSServerSearchOrder" },
            ["SetDynamicDNSRegistration"] = new[] { "FullDNSRegistrationEnabled", "DomainDNSRegistrationEnabled" },
        };

        public ManagementBaseObject GetMethodParameters(string methodName)
        {
            if (!MethodParameters.ContainsKey(methodName)) throw new ManagementException("Method not found: " + methodName);
            // The object comes back empty, not holding the method's in-parameters as in
            // System.Management; the indexer setter adds each one when it is assigned.
            return new ManagementBaseObject();
        }

        public object InvokeMethod(string methodName, object[] args)
        {
            var inParams = GetMethodParameters(methodName);
            string[] names = MethodParameters[methodName];
            for (int i = 0; i < args.Length && i < names.Length; i++) inParams[names[i]] = args[i];
            return InvokeMethod(methodName, inParams, null)["ReturnValue"];
        }

        public ManagementBaseObject InvokeMethod(string methodName, ManagementBaseObject inParameters, InvokeMethodOptions options)
        {
            GetMethodParameters(methodName);
            using (var key = Registry.LocalMachine.CreateSubKey(Wmi.InterfacesKey + "\\" + this["SettingID"]))
            {
                if (methodName == "SetDNSServerSearchOrder")
                {
                    var servers = inParameters["DNSServerSearchOrder"] as string[] ?? new string[0];
                    key.SetValue("NameServer", string.Join(",", servers));
                    this["DNSServerSearchOrder"] = servers.Length == 0 ? Wmi.ResolvConfServers() : servers;
                }
                else
                    key.SetValue("RegistrationEnabled", Convert.ToBoolean(inParameters["FullDNSRegistrationEnabled"] ?? false) ? 1 : 0, RegistryValueKind.DWord);
            }
            var result = new ManagementBaseObject();
            // ReturnValue is always 0 here, whereas the real Win32_NetworkAdapterConfiguration
            // methods return nonzero codes when they fail.
            result["ReturnValue"] = 0u;
            return result;
        }
    }

    public class ManagementObjectCollection : IEnumerable, IDisposable
    {
        readonly List<ManagementObject> items;
        internal ManagementObjectCollection(IEnumerable<ManagementObject> items) { this.items = items.ToList(); }
        public int Count => items.Count;
        public IEnumerator GetEnumerator() => items.GetEnumerator();
        public void Dispose() { }
    }

    public class ManagementClass
    {
        readonly string className;
        public ManagementClass(string path) { className = path.Substring(path.LastIndexOf(':') + 1); }
        public ManagementObjectCollection GetInstances() => new ManagementObjectCollection(Wmi.Instances(className));
    }

    public class ManagementObjectSearcher : IDisposable
    {
        readonly string query;
        public ManagementObjectSearcher(string queryString) { query = queryString; }
        public ManagementObjectSearcher(string scope, string queryString) { query = queryString; }
        public ManagementObjectSearcher(ManagementScope scope, ObjectQuery query) { this.query = query.QueryString; }

        public ManagementObjectCollection Get()
        {
            // Only SELECT … FROM class with optional equality tests joined by AND is understood,
            // and any scope given to the constructor is ignored; System.Management passes any WQL
            // on to the service in that scope.
            var m = Regex.Match(query, @"^\s*SELECT\s+.+?\s+FROM\s+(\w+)(?:\s+WHERE\s+(.+))?$", RegexOptions.IgnoreCase);
            if (!m.Success) throw new ManagementException("Invalid query");
            var conditions = m.Groups[2].Success
                ? Regex.Split(m.Groups[2].Value, @"\s+AND\s+", RegexOptions.IgnoreCase).Select(c => c.Split('=')).ToList()
                : new List<string[]>();
            return new ManagementObjectCollection(Wmi.Instances(m.Groups[1].Value).Where(o => conditions.All(c =>
                string.Equals(Convert.ToString(o[c[0].Trim()]), c[1].Trim().Trim('\'', '"'), StringComparison.OrdinalIgnoreCase))));
        }

        public void Dispose() { }
    }

    public class EventArrivedEventArgs : EventArgs
    {
        internal EventArrivedEventArgs(ManagementBaseObject newEvent) { NewEvent = newEvent; }
        public ManagementBaseObject NewEvent { get; }
    }

    public delegate void EventArrivedEventHandler(object sender, EventArrivedEventArgs e);

    /// <summary>RegistryTreeChangeEvent: polls the watched subtree and raises EventArrived on a change.</summary>
    public class ManagementEventWatcher : IDisposable
    {
        readonly string hive, rootPath;
        Threading.Timer timer;
        string last;
        public event EventArrivedEventHandler EventArrived;

        public ManagementEventWatcher(ManagementScope scope, WqlEventQuery query)
        {
            hive = Regex.Match(query.QueryString, @"Hive\s*=\s*'([^']*)'").Groups[1].Value;
            rootPath = Regex.Match(query.QueryString, @"RootPath\s*=\s*'([^']*)'").Groups[1].Value.Replace(@"\\", @"\");
            if (!query.QueryString.Contains("RegistryTreeChangeEvent") || hive != "HKEY_LOCAL_MACHINE")
                throw new ManagementException("Unsupported event query");
        }

        public void Start()
        {
            last = Snapshot();
            timer = new Threading.Timer(_ =>
            {
                string now = Snapshot();
                if (now == last) return;
                last = now;
                var e = new ManagementBaseObject();
                e["Hive"] = hive;
                e["RootPath"] = rootPath;
                EventArrived?.Invoke(this, new EventArrivedEventArgs(e));
            }, null, 500, 500);
        }

        string Snapshot()
        {
            var sb = new StringBuilder();
            void Walk(RegistryKey key, string path)
            {
                if (key == null) return;
                foreach (string name in key.GetValueNames().OrderBy(n => n))
                {
                    object v = key.GetValue(name);
                    sb.Append(path).Append('|').Append(name).Append('=').Append(v is string[] a ? string.Join(",", a) : v).Append('\n');
                }
                foreach (string sub in key.GetSubKeyNames().OrderBy(n => n))
                    using (var k = key.OpenSubKey(sub)) Walk(k, path + "\\" + sub);
            }
            using (var root = Registry.LocalMachine.OpenSubKey(rootPath)) Walk(root, "");
            return sb.ToString();
        }

        public void Stop() { timer?.Dispose(); timer = null; }
        public void Dispose() => Stop();
    }

    /// <summary>The instances of each WMI class, read from this machine.</summary>
    static class Wmi
    {
        internal const string InterfacesKey = @"SYSTEM\CurrentControlSet\Services\Tcpip\Parameters\Interfaces";

        // CPUID leaf 1 EDX feature bits, in bit order, by their /proc/cpuinfo names.
        static readonly string[] EdxFlags = { "fpu", "vme", "de", "pse", "tsc", "msr", "pae", "mce", "cx8", "apic", null, "sep", "mtrr", "pge", "mca", "cmov",
            "pat", "pse36", "pn", "clflush", null, "dts", "acpi", "mmx", "fxsr", "sse", "sse2", "ss", "ht", "tm", "ia64", "pbe" };

        internal static IEnumerable<ManagementObject> Instances(string className)
        {
            switch (className.ToLowerInvariant())
            {
                case "win32_processor": return Processors();
                case "win32_networkadapterconfiguration": return Adapters();
                case "win32_useraccount": return Accounts();
                default: throw new ManagementException("Invalid class " + className);
            }
        }

        static ManagementObject New(string className) => new ManagementObject { ClassName = className };

        static IEnumerable<ManagementObject> Processors()
        {
            string text = File.ReadAllText("/proc/cpuinfo");
            foreach (string block in text.Split(new[] { "\n\n" }, StringSplitOptions.RemoveEmptyEntries).Take(1))
            {
                var fields = block.Split('\n').Where(l => l.Contains(':'))
                    .GroupBy(l => l.Substring(0, l.IndexOf(':')).Trim())
                    .ToDictionary(g => g.Key, g => g.First().Substring(g.First().IndexOf(':') + 1).Trim());
                var cpu = New("Win32_Processor");
                cpu["Name"] = fields.TryGetValue("model name", out string name) ? name : null;
                if (fields.TryGetValue("cpu family", out string fam) && fields.TryGetValue("model", out string mod) && fields.TryGetValue("flags", out string flags))
                {
                    int family = int.Parse(fam), model = int.Parse(mod);
                    int stepping = fields.TryGetValue("stepping", out string st) && int.TryParse(st, out int s) ? s : 0;
                    uint eax = (uint)(stepping | (model & 0xF) << 4 | Math.Min(family, 0xF) << 8 | (model >> 4) << 16 | Math.Max(family - 0xF, 0) << 20);
                    var set = new HashSet<string>(flags.Split(' '));
                    uint edx = 0;
                    for (int bit = 0; bit < 32; bit++) if (EdxFlags[bit] != null && set.Contains(EdxFlags[bit])) edx |= 1u << bit;
                    cpu["ProcessorId"] = edx.ToString("X8") + eax.ToString("X8");
                }
                yield return cpu;
            }
        }

        internal static string[] ResolvConfServers() => File.Exists("/etc/resolv.conf")
            ? File.ReadAllLines("/etc/resolv.conf").Select(l => l.Trim().Split(new[] { ' ', '\t' }, StringSplitOptions.RemoveEmptyEntries))
                .Where(p => p.Length > 1 && p[0] == "nameserver").Select(p => p[1]).ToArray()
            : new string[0];

        static IEnumerable<ManagementObject> Adapters()
        {
            var byName = NetworkInterface.GetAllNetworkInterfaces().ToDictionary(n => n.Name);
            foreach (string dir in Directory.GetDirectories("/sys/class/net").OrderBy(d => d))
            {
                string name = Path.GetFileName(dir);
                if (name == "lo") continue;
                string id;
                // SettingID is a GUID made from the MD5 hash of the interface name, so it stays
                // the same for that name across runs; on Windows it is the adapter's own GUID.
                using (var md5 = MD5.Create()) id = new Guid(md5.ComputeHash(Encoding.UTF8.GetBytes(name))).ToString("B").ToUpper();
                var nic = New("Win32_NetworkAdapterConfiguration");
                nic["Description"] = nic["Caption"] = name;
                nic["SettingID"] = id;
                nic["MacAddress"] = File.ReadAllText(Path.Combine(dir, "address")).Trim().ToUpper();
                nic["IPEnabled"] = byName.TryGetValue(name, out var ni) && ni.OperationalStatus != OperationalStatus.Down
                    && ni.GetIPProperties().UnicastAddresses.Any(a => a.Address.AddressFamily == Net.Sockets.AddressFamily.InterNetwork);
                string stored;
                using (var key = Registry.LocalMachine.OpenSubKey(InterfacesKey + "\\" + id)) stored = key?.GetValue("NameServer") as string;
                nic["DNSServerSearchOrder"] = string.IsNullOrEmpty(stored) ? ResolvConfServers() : stored.Split(',');
                yield return nic;
            }
        }

        static IEnumerable<ManagementObject> Accounts()
        {
            string machineId = File.Exists("/etc/machine-id") ? File.ReadAllText("/etc/machine-id").Trim() : Environment.MachineName;
            byte[] h;
            using (var md5 = MD5.Create()) h = md5.ComputeHash(Encoding.UTF8.GetBytes(machineId));
            string domain = $"S-1-5-21-{BitConverter.ToUInt32(h, 0)}-{BitConverter.ToUInt32(h, 4)}-{BitConverter.ToUInt32(h, 8)}";
            foreach (string line in File.ReadAllLines("/etc/passwd"))
            {
                string[] p = line.Split(':');
                if (p.Length < 3 || !int.TryParse(p[2], out int uid) || (uid != 0 && (uid < 1000 || uid >= 65534))) continue;
                var account = New("Win32_UserAccount");
                account["Name"] = p[0];
                account["SID"] = domain + "-" + (uid == 0 ? 500 : uid);
                yield return account;
            }
        }
    }
}
