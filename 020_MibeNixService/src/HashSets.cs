/*
 * Holds two shared case-insensitive string sets and turns sets, or dictionaries of sets, into
 * order-independent ints, so a content change can be spotted by comparing hashes.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace MibeNix.Service
{
    static class HashSets
    {
        #region ------------------- HashSet Variables (used in inline tasks) -------------------
        internal static HashSet<string> deviceWhitelist = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
        internal static HashSet<string> blackListDomains = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
        #endregion
        #region ------------------- Main functions -------------------
        /// <summary>
        /// Null and empty both give 0. {"b","A"} joins as "A;b" whatever the insertion order.
        /// string.GetHashCode can differ between processes, so these ints are only comparable
        /// within one run.
        /// </summary>
        public static int GetHashSetHash(HashSet<string> set)
        {
            if (set == null || set.Count == 0) return 0;
            // Sort to make hash order-independent
            return string.Join(";", set.OrderBy(s => s, StringComparer.OrdinalIgnoreCase)).GetHashCode();
        }

        /// <summary>
        /// Each entry renders as "key=v1,v2" with keys and values sorted, joined by '|', e.g.
        /// "a=x,y|b=z".
        /// </summary>
        public static int GetDictionaryHash(Dictionary<string, HashSet<string>> dict)
        {
            if (dict == null || dict.Count == 0) return 0;
            return string.Join("|", dict
                .OrderBy(kv => kv.Key, StringComparer.OrdinalIgnoreCase)
                .Select(kv => kv.Key + "=" + string.Join(",", kv.Value.OrderBy(v => v, StringComparer.OrdinalIgnoreCase)))
            ).GetHashCode();
        }
        #endregion
    }
}
