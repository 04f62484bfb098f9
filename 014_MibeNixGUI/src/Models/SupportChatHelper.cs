/*
 * Holds support-chat settings as static state. IntercomUserData and CustomerlyUserData carry user
 * identity values. CustomerlyID turns a chosen app enum into an app-id string and a matching
 * hash-key string. Setting SetAppId is the only call needed, since it also picks the hash key;
 * AppId and HashKey then look up the current choice.
 */
using System;
using System.Collections.Generic;
using System.Net.NetworkInformation;
using MibeNix.DataLib;
using MibeNix.DebugConsole;
using MibeNix.GUI.Classes;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using MibeNix.SessionManager;

namespace MibeNix.GUI.Models
{
    public class SupportChatHelper
   {
        public static class IntercomUserData
        {
            public static string loadConv_id { get; set; } = "";
            /// <summary>
            /// These are marked null! only to satisfy non-nullable checks. They start out null
            /// until assigned, unlike loadConv_id, which starts as an empty string.
            /// </summary>
            public static string email { get; set; } = null!;
            public static string user_hash { get; set; } = null!;
            public static string user_id { get; set; } = null!;

        }

        public class CustomerlyUserData
        {
            public string email { get; set; } = null!;
            public string name { get; set; } = null!;
            /// <summary>
            /// This is static, unlike email and name, so one user_id is shared by every
            /// CustomerlyUserData instance.
            /// </summary>
            public static string user_id { get; set; } = null!;
        }

        public enum CustomerlyAppIDs
        {
            atc_prod,
            atc_testing,
            mm_prod,
            mm_testing,
            live247
        }

        public static class CustomerlyID
        {
            private static CustomerlyAppIDs _appId = CustomerlyAppIDs.atc_prod;

            /// <summary>
            /// The prod and testing entries of atc share one id string, as do those of mm.
            /// Switching between prod and testing therefore changes only the hash key.
            /// </summary>
            private static readonly Dictionary<CustomerlyAppIDs, string> appIdMappings =
                new Dictionary<CustomerlyAppIDs, string>
                {
                    { CustomerlyAppIDs.atc_prod, "CUSTOMERLY_APP_ID_1" },
                    { CustomerlyAppIDs.atc_testing, "CUSTOMERLY_APP_ID_1" },
                    { CustomerlyAppIDs.mm_prod, "CUSTOMERLY_APP_ID_2" },
                    { CustomerlyAppIDs.mm_testing, "CUSTOMERLY_APP_ID_2" },
                    { CustomerlyAppIDs.live247, "CUSTOMERLY_APP_ID_3" }
                };

            public static CustomerlyAppIDs SetAppId
            {
                get => _appId;
                set
                {
                    _appId = value;
                    // The mapping works by member name, so the two enums must keep identical
                    // names. For example, mm_testing becomes CustomerlyHashKeys.mm_testing, and a
                    // name missing from CustomerlyHashKeys makes Enum.Parse throw.
                    SetHashKey = (CustomerlyHashKeys)Enum.Parse(typeof(CustomerlyHashKeys), _appId.ToString());
                }
            }

            public static string AppId => appIdMappings[_appId];

            public static string? ApiBase { get; private set; }

            private static CustomerlyHashKeys _hashKey = CustomerlyHashKeys.atc_prod;

            private static readonly Dictionary<CustomerlyHashKeys, string> hashKeyMappings =
                new Dictionary<CustomerlyHashKeys, string>
                {
                    { CustomerlyHashKeys.atc_prod, "customerly_prod_hash_key" },
                    { CustomerlyHashKeys.atc_testing, "customerly_testing_hash_key" },
                    { CustomerlyHashKeys.mm_prod, "customerly_mm_prod_hash_key" },
                    { CustomerlyHashKeys.mm_testing, "customerly_mm_testing_hash_key" },
                    { CustomerlyHashKeys.live247, "customerly_live247_hash_key" }
                };

            public static CustomerlyHashKeys SetHashKey
            {
                get => _hashKey;
                set => _hashKey = value;
            }

            public static string HashKey => hashKeyMappings[_hashKey];
        }

        public enum CustomerlyHashKeys
        {
            atc_prod,
            atc_testing,
            mm_prod,
            mm_testing,
            live247
        }
    }
}
