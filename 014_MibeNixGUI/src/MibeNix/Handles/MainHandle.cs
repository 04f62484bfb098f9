/*
 * Writes a fixed message to the console whenever MainApp is called.
 */
using System;
using System.Windows.Forms;

namespace MibeNix.Handles
{
    public static class MainHandle
    {
        public static void MainApp()
        {
            Console.WriteLine("I'm being handled.");
        }
    }
}
