using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;

namespace PririRex.Tests
{
    /// <summary>Drives the real C# forms in this process under Xvfb, as a user clicks them.</summary>
    public static class FormDriver
    {
        /// <summary>The texts of the message boxes the forms showed; each is answered with OK.</summary>
        public static readonly List<string> Messages = new List<string>();

        public static void Act(Action action)
        {
            using (var closer = new Timer { Interval = 100 })
            {
                closer.Tick += (s, e) =>
                {
                    foreach (var f in Application.OpenForms.Cast<Form>().Where(f => f.GetType().Name == "MessageBoxForm").ToList())
                    {
                        Messages.Add((string)f.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(f));
                        f.Close();
                    }
                };
                closer.Start();
                action();
                var until = DateTime.Now.AddMilliseconds(300);
                while (DateTime.Now < until) { Application.DoEvents(); System.Threading.Thread.Sleep(10); }
            }
        }

        public static T Find<T>(Form form, string name) where T : Control => (T)form.Controls.Find(name, true)[0];

        public static void Click(Form form, string name) => Act(() => ((IButtonControl)Find<Control>(form, name)).PerformClick());
    }
}
