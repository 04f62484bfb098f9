/*
 * Keeps service-wide static state: two running flags that start false, and two System.Timers
 * timers created here with default settings and not started.
 */
using System;
using System.Timers;

namespace MibeNix.Service
{
    static class Caching
    {
        #region ------------------- Variables -------------------
        public static Boolean isClearCacheTimerRunning = false;
        public static Boolean isCombineTimerRunning = false;
        public static System.Timers.Timer cacheclear = new System.Timers.Timer();
        public static System.Timers.Timer combinedtimer = new System.Timers.Timer();
        #endregion
    }
}
