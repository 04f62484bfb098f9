using System.Text.RegularExpressions;

namespace DnsBlockerServer
{
    /// <summary>
    /// The question of a DNS query: the name asked for and its record type and class.
    /// </summary>
    public class DnsQuery
    {
        public string Domain { get; set; }
        public ushort Type { get; set; }
        public ushort Class { get; set; }
    }

    /// <summary>
    /// One blocking rule of a category, with the regular expression it was compiled to.
    /// </summary>
    public class CompiledRule
    {
        public string Category { get; set; }
        public string OriginalRule { get; set; }
        public string Pattern { get; set; }
        public bool IsExactMatch { get; set; }
        public Regex Regex { get; set; }
    }

    /// <summary>
    /// A user's own rule from crules.json: Type "dns" with Status 1 blocks the domain in Value.
    /// </summary>
    public class CustomRule
    {
        public string Type { get; set; }
        public int Status { get; set; }
        public string Value { get; set; }
    }
}
