/*
 * Provides a standalone window for trying out NotificationHelper by hand. Each of six buttons
 * triggers one or more notifications and then confirms with a message box, or shows the exception
 * message and stack trace if a call throws. TestMain runs the form as its own application. The
 * confirmation only means the calls returned without throwing; it does not check what appeared on
 * screen.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using MibeNix.GUI.Classes;

namespace MibeNix.GUI
{
    /// <summary>
    /// Test form for WPF notifications
    /// </summary>
    public class TestNotificationForm : Form
    {
        public TestNotificationForm()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Controls are built in code. The buttons sit 50 pixels apart from y=30 to y=280 and are
        /// 40 high each, so the last one ends at 320. That is why the size set first, 400 by 300,
        /// is later raised to 400 by 370.
        /// </summary>
        private void InitializeComponent()
        {
            this.Text = "Test WPF Notifications";
            this.Size = new Size(400, 300);
            this.StartPosition = FormStartPosition.CenterScreen;

            var btnSuccess = new Button
            {
                Text = "Test Success",
                Location = new Point(50, 30),
                Size = new Size(300, 40)
            };
            btnSuccess.Click += (s, e) => TestSuccess();

            var btnError = new Button
            {
                Text = "Test Error",
                Location = new Point(50, 80),
                Size = new Size(300, 40)
            };
            btnError.Click += (s, e) => TestError();

            var btnWarning = new Button
            {
                Text = "Test Warning",
                Location = new Point(50, 130),
                Size = new Size(300, 40)
            };
            btnWarning.Click += (s, e) => TestWarning();

            var btnInfo = new Button
            {
                Text = "Test Info",
                Location = new Point(50, 180),
                Size = new Size(300, 40)
            };
            btnInfo.Click += (s, e) => TestInfo();

            var btnBlockAlert = new Button
            {
                Text = "Test Block Alert (Security)",
                Location = new Point(50, 230),
                Size = new Size(300, 40),
                BackColor = Color.FromArgb(0xD3, 0x2F, 0x2F),
                ForeColor = Color.White
            };
            btnBlockAlert.Click += (s, e) => TestBlockAlert();

            var btnMultiple = new Button
            {
                Text = "Test Multiple (Stacking)",
                Location = new Point(50, 280),
                Size = new Size(300, 40)
            };
            btnMultiple.Click += (s, e) => TestMultiple();

            this.Size = new Size(400, 370);
            this.Controls.Add(btnSuccess);
            this.Controls.Add(btnError);
            this.Controls.Add(btnWarning);
            this.Controls.Add(btnInfo);
            this.Controls.Add(btnBlockAlert);
            this.Controls.Add(btnMultiple);
        }

        private void TestSuccess()
        {
            // Every test method repeats this try/catch, so a failing helper call is reported in a
            // dialog instead of escaping the Click handler.
            try
            {
                NotificationHelper.ShowSuccess("Success Test", "This is a success notification", 5000);
                MessageBox.Show("Success notification shown!", "Test Result", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
            catch (Exception ex)
            {
                MessageBox.Show("Error: " + ex.Message + "\n\n" + ex.StackTrace, "Test Failed", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        private void TestError()
        {
            try
            {
                NotificationHelper.ShowError("Error Test", "This is an error notification", 5000);
                MessageBox.Show("Error notification shown!", "Test Result", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
            catch (Exception ex)
            {
                MessageBox.Show("Error: " + ex.Message + "\n\n" + ex.StackTrace, "Test Failed", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        private void TestWarning()
        {
            try
            {
                NotificationHelper.ShowWarning("Warning Test", "This is a warning notification", 5000);
                MessageBox.Show("Warning notification shown!", "Test Result", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
            catch (Exception ex)
            {
                MessageBox.Show("Error: " + ex.Message + "\n\n" + ex.StackTrace, "Test Failed", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        private void TestInfo()
        {
            try
            {
                NotificationHelper.ShowInfo("Info Test", "This is an info notification", 5000);
                MessageBox.Show("Info notification shown!", "Test Result", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
            catch (Exception ex)
            {
                MessageBox.Show("Error: " + ex.Message + "\n\n" + ex.StackTrace, "Test Failed", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Shows two block alerts that differ in callback and boolean flag. The first passes a
        /// callback that opens a message box with true; the second passes null with false.
        /// </summary>
        private void TestBlockAlert()
        {
            try
            {
                // ProAccess = true: Button enabled
                NotificationHelper.ShowDefaultBlockAlert(
                    "TeamViewer.exe",
                    "Custom Security Rule",
                    "Chat with Support",
                    () => { MessageBox.Show("Support chat would open here!", "Button Clicked", MessageBoxButtons.OK, MessageBoxIcon.Information); },
                    true,
                    10000);

                // This runs on the UI thread, so the form stays unresponsive for 300 ms between
                // the two alerts.
                System.Threading.Thread.Sleep(300);

                // Test case 2: ProAccess = false (button should be disabled + badge)
                NotificationHelper.ShowDefaultBlockAlert(
                    "AnyDesk.exe",
                    "Malware Detection",
                    "Chat with Support",
                    null,
                    false,
                    10000);

                MessageBox.Show(
                    "Block alert notifications shown!\n\n" +
                    "1st: With PRO access (enabled button)\n" +
                    "2nd: Without PRO access (badge + grayscale button)",
                    "Test Result",
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Information);
            }
            catch (Exception ex)
            {
                MessageBox.Show("Error: " + ex.Message + "\n\n" + ex.StackTrace, "Test Failed", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Fires the four notification kinds in order with a 200 ms pause between calls. That is
        /// 600 ms in total on the UI thread, so each notification arrives separately.
        /// </summary>
        private void TestMultiple()
        {
            try
            {
                NotificationHelper.ShowSuccess("Test 1", "First notification", 5000);
                System.Threading.Thread.Sleep(200);
                NotificationHelper.ShowError("Test 2", "Second notification", 5000);
                System.Threading.Thread.Sleep(200);
                NotificationHelper.ShowWarning("Test 3", "Third notification", 5000);
                System.Threading.Thread.Sleep(200);
                NotificationHelper.ShowInfo("Test 4", "Fourth notification", 5000);
                MessageBox.Show("Multiple notifications shown!", "Test Result", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
            catch (Exception ex)
            {
                MessageBox.Show("Error: " + ex.Message + "\n\n" + ex.StackTrace, "Test Failed", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// WinForms needs a single-threaded apartment on the thread that runs the message loop.
        /// </summary>
        [STAThread]
        public static void TestMain()
        {
            Application.EnableVisualStyles();
            // This must run before any window is created; WinForms throws if it is called
            // afterwards.
            Application.SetCompatibleTextRenderingDefault(false);
            Application.Run(new TestNotificationForm());
        }
    }
}
