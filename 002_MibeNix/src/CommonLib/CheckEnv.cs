/*
 * Reads per-user, then machine-wide, environment variables to decide whether test mode is on and
 * which web UI, API endpoint and key the process uses. The choice is written into the shared Env
 * settings. The Env Active* fields are assigned here, so they reflect the variable only after
 * checkEnvironment has run.
 */
using MibeNix.DataLib;
using System;

namespace MibeNix.CommonLib
{
    public static class CheckEnv
    {
        public static bool isTesting()
        {
            // User scope is tried first and Machine scope only when the user value is null or
            // empty, so a user setting overrides the machine one.
            string environmentVariableValue = Environment.GetEnvironmentVariable("AST_TESTING", EnvironmentVariableTarget.User);
            if (string.IsNullOrEmpty(environmentVariableValue))
            {
                // Try HKLM if HKCU is not set
                environmentVariableValue = Environment.GetEnvironmentVariable("AST_TESTING", EnvironmentVariableTarget.Machine);
            }

            if (string.IsNullOrEmpty(environmentVariableValue))
            {
                LogManager.LogFunctions.Log("DEBUG", "Environment variable AST_TESTING is not set.", ConsoleColor.White);
                return false;
            }

            // Only the exact string "1" enables testing; "true" or " 1" yield false.
            return environmentVariableValue == "1";
        }


        
        /// <summary>
        /// Returns 1 when a recognised override (dev, local or prod, in any case) is set, and 0
        /// when the variable is missing or unknown.
        /// </summary>
        public static int checkEnvironment()
        {
            string environmentVariableValue = Environment.GetEnvironmentVariable("AST_ACTIVEWEBAPI", EnvironmentVariableTarget.User);
            if (string.IsNullOrEmpty(environmentVariableValue))
            {
                // Try HKLM if HKCU is not set
                environmentVariableValue = Environment.GetEnvironmentVariable("AST_ACTIVEWEBAPI", EnvironmentVariableTarget.Machine);
            }

            if (string.IsNullOrEmpty(environmentVariableValue))
            {
                LogManager.LogFunctions.Log("DEBUG", "Environment variable AST_ACTIVEWEBAPI is not set. Setting default: PROD", ConsoleColor.White);
                // A missing variable falls back to the production URLs and key, with the debug
                // console off.
                Env.ActiveWebUIUrl = Env.ProdWebUIUrl;
                Env.ActiveAPIUrl = Env.ProdAPIUrl;
                Env.ActiveApiKey = Env.nonExposedProdApiKey;
                Env.debugConsole = false;

                return 0; // Neutral
            }

            // ToLower makes matching case-insensitive, so "DEV" selects the dev branch.
            switch (environmentVariableValue.ToLower())
            {
                case "dev":
                    Env.ActiveWebUIUrl = Env.MainDevWebUIUrl;
                    Env.ActiveAPIUrl = Env.MainDevAPIUrl;
                    Env.ActiveApiKey = Env.nonExposedDevApiKey;
                    Env.debugConsole = true;
                    LogManager.LogFunctions.Log("DEBUG", "Override: Environment Web FrontEnd is set to Development.", ConsoleColor.White);
                    return 1; // Dev
                case "local":
                    // Local uses its own URLs but shares the dev API key.
                    Env.ActiveWebUIUrl = Env.LocalWebUIUrl;
                    Env.ActiveAPIUrl= Env.LocalApiUrl;
                    Env.ActiveApiKey = Env.nonExposedDevApiKey;
                    Env.debugConsole = true;
                    LogManager.LogFunctions.Log("DEBUG", "Override: Environment Web FrontEnd is set to Local.", ConsoleColor.White);
                    return 1; // Dev
                case "prod":
                    LogManager.LogFunctions.Log("DEBUG", "Override: Environment Web FrontEnd is set to Production.", ConsoleColor.White);
                    Env.debugConsole = true;
                    Env.ActiveApiKey = Env.nonExposedProdApiKey;
                    Env.ActiveWebUIUrl = Env.ProdWebUIUrl;
                    Env.ActiveAPIUrl = Env.ProdAPIUrl;
                    return 1;
                default:
                    // An unrecognised value is logged but leaves the Active* URLs and key
                    // unchanged; only the debug console is turned off.
                    LogManager.LogFunctions.Log("DEBUG", $"Override: Environment Web FrontEnd environment: {environmentVariableValue}", ConsoleColor.White);
                    Env.debugConsole = false;
                    return 0; // Unknown environment
            }

            
        }
    }
}
