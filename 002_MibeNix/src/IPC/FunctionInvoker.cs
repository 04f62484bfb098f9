/*
 * Runs public static methods by string name with string arguments. RegisterType stores methods
 * marked PipeCallable in a shared, case-insensitive table. Invoke looks up the name, converts each
 * argument to its parameter type, calls the method and returns a status and text pair. A method
 * can be found only after its type is registered.
 */
using Newtonsoft.Json;
using System;
using System.Collections.Concurrent;
using System.Reflection;

namespace MibeNix.IPC
{
    [AttributeUsage(AttributeTargets.Method)]
    public sealed class PipeCallableAttribute : Attribute
    {
        public string Name { get; }
        /// <summary>
        /// A null or blank name means the method's own name is used.
        /// </summary>
        public PipeCallableAttribute(string name = null) { Name = name; }
    }

    public static class FunctionInvoker
    {
        /// <summary>
        /// Shared across threads; case-insensitive keys make "GetInfo" and "getinfo" reach the same
        /// method.
        /// </summary>
        private static readonly ConcurrentDictionary<string, MethodInfo> _cache =
            new ConcurrentDictionary<string, MethodInfo>(StringComparer.OrdinalIgnoreCase);

        public static void RegisterType<T>() => RegisterType(typeof(T));
        public static void RegisterType(Type t)
        {
            var methods = t.GetMethods(BindingFlags.Public | BindingFlags.Static);
            foreach (var m in methods)
            {
                var attr = m.GetCustomAttribute<PipeCallableAttribute>();
                if (attr == null) continue;
                var name = string.IsNullOrWhiteSpace(attr.Name) ? m.Name : attr.Name;
                // Indexer assignment, so a later method with the same name replaces the earlier
                // one; only one overload survives.
                _cache[name] = m;
            }
        }

        public static (string status, string result) Invoke(string name, string[] args)
        {
            if (!_cache.TryGetValue(name, out var method))
                return ("unknown_function", $"Function '{name}' not registered.");

            var ps = method.GetParameters();
            // A null args array counts as zero arguments; counts must match exactly, so optional
            // parameters are never filled.
            if ((args?.Length ?? 0) != ps.Length)
                return ("parameter_mismatch", $"expected {ps.Length}, received {(args?.Length ?? 0)}");

            try
            {
                var typed = new object[ps.Length];
                for (int i = 0; i < ps.Length; i++)
                {
                    var p = ps[i];
                    if (p.ParameterType == typeof(string)) { typed[i] = args[i]; continue; }
                    // Enums parse by name ignoring case; other types go through
                    // Convert.ChangeType, e.g. "42" becomes int 42.
                    if (p.ParameterType.IsEnum) { typed[i] = Enum.Parse(p.ParameterType, args[i], true); continue; }
                    typed[i] = Convert.ChangeType(args[i], p.ParameterType);
                }

                var result = method.Invoke(null, typed);
                if (result == null) return ("ok", null);
                if (result is string s) return ("ok", s);
                // Bools become "true" or "false" and ints their digits, e.g. 42 gives ("ok",
                // "42"); a void method gives ("ok", null).
                if (result is bool b) return ("ok", b ? "true" : "false");
                if (result is int i2) return ("ok", i2.ToString());

                // JSON for complex results
                var json = JsonConvert.SerializeObject(result);
                return ("ok", json);
            }
            catch (Exception ex)
            {
                // GetBaseException unwraps the reflection wrapper, so the message comes from the
                // method itself or from the failed conversion.
                return ("error", ex.GetBaseException().Message);
            }
        }
    }
}
