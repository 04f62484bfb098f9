/*
 * Keeps a small list of values, each with a type, in dwps.json under the data folder, so they can
 * be watched for breaches. Callers can read the raw file, add or remove an entry, or fetch an
 * entry's stored breach info. Every operation re-reads the whole file and deserializes it to a
 * list of dwpsData; add and remove then rewrite the full list as indented JSON. Results come back
 * as a ResponseDW with status "success" or "error" and a short code or payload in result. Nothing
 * here fills info or lastChecked; new entries are created as "unchecked" with no info.
 */
using MibeNix.DataLib;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace MibeNix.CommonLib
{
    public static class DarkWebScannerHelper
    {
        #region lists
        /// <summary>
        /// One watched entry as stored in dwps.json; the property names are the JSON keys written
        /// by the serializer.
        /// </summary>
        public class dwpsData
        {
            public int id {  get; set; }
            public DateTimeOffset? lastChecked { get; set; }

            public string value {  get; set; }
            public string type { get; set; }

            public string passwordCount {  get; set; }

            /// <summary>
            /// Null until breach results are stored; getBreachInfo returns it serialized.
            /// </summary>
            public Info info { get; set; }
            public string status { get; set; }

            public int count { get; set; }

        }

        public class Info
        {
            public List<Breach> Breaches { get; set; }
            public object Pastes { get; set; }          // null or array, just store as object

           

        }

        /// <summary>
        /// One breach record inside Info.Breaches; PwnCount is a long so large counts fit.
        /// </summary>
        public class Breach
        {
            public string Name { get; set; }
            public string Title { get; set; }
            public string Domain { get; set; }
            public string BreachDate { get; set; }
            public string AddedDate { get; set; }
            public string ModifiedDate { get; set; }
            public long PwnCount { get; set; }
            public string Description { get; set; }
            public string LogoPath { get; set; }
            public List<string> DataClasses { get; set; }
            public bool IsVerified { get; set; }
            public bool IsFabricated { get; set; }
            public bool IsSensitive { get; set; }
            public bool IsRetired { get; set; }
            public bool IsSpamList { get; set; }
            public bool IsMalware { get; set; }
            public bool IsSubscriptionFree { get; set; }
            public bool IsStealerLog { get; set; }
        }

        #endregion lists

        #region functions

        /// <summary>
        /// Returns the file's raw JSON without parsing it, or an empty string when the file does
        /// not exist, so callers must handle both.
        /// </summary>
        public static string populateDwSubs()
        {
            string filePath = Path.Combine(PririRexData.ASDataFolder, "dwps.json");
            if (IOChecks.FileExists(filePath))
            {
                return FileWriteRead.ReadFromFile(filePath);
            }
            return string.Empty;
        }
        public static ResponseDW addProactiveDw(string value, string type)
        {
            try
            {
                string filePath = Path.Combine(PririRexData.ASDataFolder, "dwps.json");
                if (IOChecks.FileExists(filePath))
                {
                    string json = FileWriteRead.ReadFromFile(filePath);
                    List<dwpsData> entries = JsonConvert.DeserializeObject<List<dwpsData>>(json);
                    // Caps the list at 10 entries: with 10 already stored, the add is refused with
                    // result "max" before the duplicate check runs.
                    if (entries.Count >= 10)
                    {
                        return new ResponseDW { status = "error", result = "max" };
                    }

                    bool exists = entries.Any(x => x.value.Equals(value, StringComparison.OrdinalIgnoreCase));
                    if (exists)
                    {
                        return new ResponseDW { status = "error", result = "exists" };
                    }

                    // The new id is one past the current maximum, not the count, so ids stay
                    // unique after removals: with ids 1, 2 and 5 the next is 6.
                    int newId = entries.Count == 0 ? 1 : entries.Max(x => x.id) + 1;
                    dwpsData newEntry = new dwpsData
                    {
                        id = newId,
                        value = value,
                        type = type.ToString(),
                        info = null,
                        status = "unchecked",
                        count = 0
                    };
                    entries.Add(newEntry);
                    string updatedJson = JsonConvert.SerializeObject(entries, Formatting.Indented);
                    FileWriteRead.WriteToFile(filePath, updatedJson);
                    return new ResponseDW { status = "success", result = "added" };
                }

                // With no file yet, the first entry starts a new list with id 1.
                List<dwpsData> newEntries = new List<dwpsData>
                {
                    new dwpsData
                    {
                        id = 1,
                        value = value,
                        type = type.ToString(),
                        info = null,
                        status = "unchecked",
                        count = 0
                    }
                };
                string newJson = JsonConvert.SerializeObject(newEntries, Formatting.Indented);
                FileWriteRead.WriteToFile(filePath, newJson);
                return new ResponseDW { status = "success", result = "added" };
            }
            catch (Exception ex)
            {
                // Any exception, including unreadable JSON, is logged and returned as an error
                // whose result is the exception message.
                LogManager.LogFunctions.Log("ERROR", "Could not add to proactive scan: " + ex.Message, ConsoleColor.White);
                return new ResponseDW
                {
                    status = "error",
                    result = ex.Message
                };
            }
        }

        /// <summary>
        /// Removes by id; returns "nofile" or "noentry" without writing when there is nothing to
        /// remove. Unlike the add path, exceptions here are not caught.
        /// </summary>
        public static ResponseDW removeProactiveDw(int id)
        {
            string filePath = Path.Combine(PririRexData.ASDataFolder, "dwps.json");
            if (!IOChecks.FileExists(filePath))
            {
                return new ResponseDW { status = "error", result = "nofile" };
            }
            string json = FileWriteRead.ReadFromFile(filePath);
            List<dwpsData> entries = JsonConvert.DeserializeObject<List<dwpsData>>(json);
            dwpsData entry = entries.FirstOrDefault(x => x.id == id);
            if (entry == null)
            {
                return new ResponseDW { status = "error", result = "noentry" };
            }
            // The remaining entries keep their ids; nothing is renumbered.
            entries.Remove(entry);
            string updatedJson = JsonConvert.SerializeObject(entries, Formatting.Indented);
            FileWriteRead.WriteToFile(filePath, updatedJson);
            return new ResponseDW
            {
                status = "success",
                result = "removed"
            };
        }

        /// <summary>
        /// Returns only the entry's info as JSON; for a fresh entry info is null, so result is the
        /// text "null".
        /// </summary>
        public static ResponseDW getBreachInfo(int id)
        {
            string filePath = Path.Combine(PririRexData.ASDataFolder, "dwps.json");
            if (!IOChecks.FileExists(filePath))
            {
                return new ResponseDW { status = "error", result = "nofile" };
            }
            string json = FileWriteRead.ReadFromFile(filePath);
            List<dwpsData> entries = JsonConvert.DeserializeObject<List<dwpsData>>(json);
            dwpsData entry = entries.FirstOrDefault(x => x.id == id);
            if (entry == null)
            {
                return new ResponseDW { status = "error", result = "noentry" };
            }
            return new ResponseDW
            {
                status = "success",
                result = JsonConvert.SerializeObject(entry.info)
            };
        }
        #endregion
        #region return response class
        /// <summary>
        /// The single reply shape shared by the operations above.
        /// </summary>
        public class ResponseDW
        {
            public string status { get; set; } // status of the response, e.g., "success" or "error"
            public string result { get; set; } // result of the operation or an error message
        }
        #endregion
    }

}
