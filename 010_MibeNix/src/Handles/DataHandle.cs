/*
 * DataLib only writes a fixed line to the console and touches no data classes.
 */
using System;

namespace MibeNix.Handles
{
    public static class DataHandle
    {
        public static void DataLib()
        {
            Console.WriteLine("DataLib handle: Open");
        }
    }
}
