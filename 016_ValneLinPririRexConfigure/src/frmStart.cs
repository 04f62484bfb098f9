/*
 * Registers this device with a web service from a small Windows Forms window, then starts an
 * installer executable found in the application's base directory. On load the form looks for an
 * email, first in a text file under the Windows Temp folder and otherwise through a remote lookup
 * of an account tag. That lookup is keyed by a hash of a SID prefix and the machine name, plus an
 * ID cut from a machine certificate. When running as the SYSTEM account it registers silently with
 * that email. Otherwise the user fills the email box, ticks both checkboxes and clicks the button.
 * A registration response containing "blocklist" is treated as success, which starts the installer
 * and exits the application.
 */
using System;
using System.Security.Principal;
using System.Security.Cryptography;
using System.Diagnostics;
using System.Text;

namespace ValneLin.PririRex.Configure
{
    #region

    using System.Windows.Forms;
    using Culture;
    using System.IO;
    using System.Security.Cryptography.X509Certificates;
    using System.Management;
    using System.Net.NetworkInformation;
    using Newtonsoft.Json.Linq;

    #endregion

    public partial class frmStart : Form
    {
        #region

        /// <summary>
        /// Caption for every message box the click handler shows; assigned in frmStart_Load.
        /// </summary>
        private string APP_TITLE;

        /// <summary>
        /// Text shown after a successful manual registration, taken from entry 0 of loadedstrings
        /// during Load.
        /// </summary>
        private string REGISTER_SUCCESS;

        private string REGISTER_FAIL;

        /// <summary>
        /// Localized text table read by position; this form uses entries 0, 1, 2, 37 and 38. Like
        /// deviceId it is filled by a field initializer, which runs before the constructor body, so
        /// it is evaluated even when the constructor ends the process.
        /// </summary>
        private readonly string[] loadedstrings = CultureInformation.LoadStrings();

        /// <summary>
        /// Device ID sent by SilentConfigure; Button1_Click reads a fresh value from cDeviceID
        /// instead of using this field.
        /// </summary>
        private readonly string deviceId = Common.DeviceIDFunctions.cDeviceID.ReadDeviceID();
        #endregion

        #region

        public frmStart()
        {
            // InitializeComponent only runs when at least one network interface is up; otherwise
            // no controls are built and the process ends with exit code 0.
            if (NetworkInterface.GetIsNetworkAvailable())
            {
                this.InitializeComponent();
            }
            else
            {
                Common.logfunctions.clog.Log_Write("No internet connection, configure tool closing.");
                // The message loop has not started yet, so Application.Exit would not end it.
                Environment.Exit(0);
            }
        }

        #endregion

        /// <summary>
        /// Returns the first label of the simple name of the first LocalMachine personal-store
        /// certificate issued under the searched issuer name. Example: a simple name "abc.def.ghi"
        /// gives "abc". A missing match, a null name or any exception all give an empty string.
        /// </summary>
        string FindCert()
        {
            try
            {
                using X509Store my = new X509Store("MY", StoreLocation.LocalMachine);
                // OpenExistingOnly keeps the store from being created if it is absent; a failure
                // to open is handled by the catch below.
                my.Open(OpenFlags.OpenExistingOnly);

                X509Certificate2Collection certColl = my.Certificates;
                // validOnly is false, so expired or untrusted certificates still match; the match
                // is on the issuer, not the subject.
                X509Certificate2Collection foundCerts = certColl.Find(

                    X509FindType.FindByIssuerName, "Panorama9 CA", false);
                if (foundCerts.Count != 0)
                {
                    X509Certificate2 cert = foundCerts[0];
                    string name = cert.GetNameInfo(X509NameType.SimpleName, false);
                    if (name != null)
                    {
                        return name.Split('.')[0];
                    }
                    else
                    {
                        return "";
                    }

                }
                else
                {
                    return "";
                }
            }
            catch (Exception ex)
            {
                Common.logfunctions.clog.Log_Err("Cannot open Certificate Store to Find Customer ID");
                Common.logfunctions.clog.Log_Err(ex.Message);
                return "";

            }
        }
        /// <summary>
        /// Builds a 40-digit lowercase hex SHA-1 of a SID prefix followed by the machine name. The
        /// SID comes from a command-line argument containing "S-1-5-" if there is one, else from
        /// the current user. In both cases the part after the last dash is cut off, so accounts
        /// sharing that prefix on one machine give the same hash. Any exception yields an empty
        /// string.
        /// </summary>
        string GetDeviceID()
        {
            try
            {
                string RegSID = "";
                string SID = "";
                string[] lines = System.Environment.GetCommandLineArgs();
                // Each matching argument overwrites RegSID, so the last match wins. Example:
                // "S-1-5-21-10-20-30-1001" becomes "S-1-5-21-10-20-30".
                foreach (string line in lines)
                {
                    if (line.Contains("S-1-5-"))
                    {
                        RegSID = line.Substring(0, line.LastIndexOf('-'));
                    }

                }
                if (RegSID != "")
                {
                    SID = RegSID;
                }
                else
                {
                    //getting SID again in case RegSID is empty
                    using (var identity = WindowsIdentity.GetCurrent())
                        SID = identity.User.Value.Substring(0, identity.User.Value.LastIndexOf('-'));

                }
                // A short well-known SID such as SYSTEM's "S-1-5-18" trims to just "S-1-5". In
                // that case the SID is taken from the WMI account list instead, and the loop keeps
                // the last account returned, trimmed the same way.
                if (SID == "S-1-5")
                {
                    SID = "";
                    using ManagementObjectSearcher objectSearcher = new ManagementObjectSearcher("root\\CIMV2", "SELECT * FROM Win32_UserAccount");
                    using ManagementObjectCollection accounts = objectSearcher.Get();
                    foreach (ManagementObject objectItem in accounts)
                    {
                        SID = objectItem["SID"].ToString();
                        SID = SID.Substring(0, SID.LastIndexOf('-'));
                    }
                }

                // Backslashes are removed from the machine name before it is appended to the SID.
                string hostname = System.Environment.MachineName.Replace(@"\", "");

                // Example: prefix "S-1-5-21-10-20-30" and host "PC01" hash the UTF-8 bytes of
                // "S-1-5-21-10-20-30PC01".
                string csid = SID + hostname;
                byte[] bytes = Encoding.UTF8.GetBytes(csid);

                using (SHA1CryptoServiceProvider sha1 = new SHA1CryptoServiceProvider())
                {
                    // This is one implementation of the abstract class SHA1.
                    byte[] result = sha1.ComputeHash(bytes);
                    // BitConverter gives "AB-CD-..."; removing the dashes and lowering the case
                    // turns the 20-byte hash into 40 hex digits.
                    return BitConverter.ToString(result).Replace("-", "").ToLower();
                }
            }
            catch (Exception ex)
            {
                Common.logfunctions.clog.Log_Err("Could not generate DeviceID.");
                Common.logfunctions.clog.Log_Err(ex.Message);
                return "";
            }
        }

        void LogandQuit()
        {
            WindowsIdentity user = WindowsIdentity.GetCurrent();
            WindowsPrincipal principal = new WindowsPrincipal(user);
            if(principal.Identity.Name != @"NT AUTHORITY\SYSTEM"){
                MessageBox.Show("PririRex already configured on this device. Unconfigure to continue", "ValneLin PririRex",
            MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
            else
            {
                Process p = new Process();
                p.StartInfo.FileName = AppDomain.CurrentDomain.BaseDirectory + "pririrex.installer.exe";
                p.Start();
            }
            Common.logfunctions.clog.Log_Write("To unconfigure you need to delete the registry key");

            Application.Exit();  
        }

        #region

        /// <summary>
        /// Sets texts, works out the email and, under the SYSTEM account, registers without user
        /// input. The email file is tried first; the remote account-tag lookup only runs when the
        /// file step returned null.
        /// </summary>
        private void frmStart_Load(object sender, EventArgs e)
        {
            this.PictureBox1.Focus();
            this.APP_TITLE = "ValneLin PririRex Register Device";
            this.REGISTER_SUCCESS = this.loadedstrings[0];
            this.REGISTER_FAIL = this.loadedstrings[1];
            // The checkbox labels use entries 38 and 37; if either is missing, the catch leaves
            // the designer's English labels in place.
            try
            {
                this.chkTos.Text = this.loadedstrings[38];
                this.chkVerify.Text = this.loadedstrings[37];
            }
            catch
            {

            }
            // Null means the file is absent or could not be read. An existing but empty file gives
            // "" instead, which skips the remote lookup and is used as the email.
            string email = CheckEmailFromFile();
            if (email == null)
            {
                string CID = FindCert();
                string p9id = GetDeviceID();

                if (CID == null || p9id == null)
                {
                    Common.logfunctions.clog.Log_Err("Could not get CID or P9DeviceID, register will fail.");
                }
                else
                {
                    try
                    {
                        // The lookup is keyed by the hashed ID from GetDeviceID and the
                        // certificate-derived ID. The field deviceId is only written to the log
                        // next to them and is not sent here.
                        string p9response = Common.webfunctions.httpWebRequest.getP9AccountTag(p9id, CID);
                        Common.logfunctions.clog.Log_Write("P9DeviceID: " + p9id);
                        Common.logfunctions.clog.Log_Write("P9CID: " + CID);
                        Common.logfunctions.clog.Log_Write("ASTDeviceID: " + this.deviceId);
                        // A response containing "error" anywhere, or an empty one, is logged and
                        // leaves email null.
                        if (p9response.Contains("error") || p9response == "")
                        {
                            Common.logfunctions.clog.Log_Err("P9Request returned and error.");
                            Common.logfunctions.clog.Log_Err(p9response);
                        }
                        else
                        {
                            try
                            {
                                // A body that is not valid JSON throws here and ends in the inner
                                // catch, again leaving email null.
                                JObject json = JObject.Parse(p9response);
                                // A missing or null "account_tag" gives null, which is logged
                                // below.
                                email = (string)json["account_tag"];
                                if (email == null)
                                {
                                    Common.logfunctions.clog.Log_Write("account_tag for device_id '" + p9id + "' is empty. Register will fail.");
                                    Common.logfunctions.clog.Log_Err("account_tag for device_id '" + p9id + "' is empty. Register will fail.");
                                }
                            }
                            catch (Exception ex)
                            {
                                Common.logfunctions.clog.Log_Err("Error while parsing json result: " + ex.Message);
                            }
                        }
                    }
                    catch (Exception ex)
                    {
                        Common.logfunctions.clog.Log_Err("Error before p9request: " + ex.Message);
                    }
                }
            }
            // Email is non-null here only when it came from the file or from a parsed account_tag.
            if (email != null)
            {
                this.TextBox2.Text = email;
                Common.logfunctions.clog.Log_Write("email: " + email);
            }
            // Focus starts on the button rather than TextBox2, whose Enter handler would clear the
            // email just filled in.
            this.ActiveControl = this.Button1;

            try
            {
                
                WindowsIdentity user = WindowsIdentity.GetCurrent();
                WindowsPrincipal principal = new WindowsPrincipal(user);

                // Only the exact name NT AUTHORITY\SYSTEM triggers silent registration; any other
                // account waits for Button1.
                if (principal.Identity.Name == @"NT AUTHORITY\SYSTEM")
                {
                    Common.logfunctions.clog.Log_Write("Configure program started under SYSTEM permissions, will silently configure");
                    if (email != null)
                    {
                        // Silent registration runs during Load, before the user can interact with
                        // the form.
                        SilentConfigure(email);
                    }
                    else
                    {
                        Common.logfunctions.clog.Log_Write("email variable empty, can not register.");
                    }
                }
            }
            catch
            {
                Common.logfunctions.clog.Log_Err("Could not get Users Identity, install fails if tried as silent");
            }
        }

        /// <summary>
        /// Returns null both when the file is absent and when reading it fails, so callers cannot
        /// tell the two apart. A present file gives its text, which may be empty.
        /// </summary>
        private string CheckEmailFromFile()
        {
            try
            {
                // Reads %WINDIR%\Temp\email.txt. The file content is returned trimmed, without a
                // trailing newline.
                string path = Environment.GetFolderPath(Environment.SpecialFolder.Windows) + "\\Temp\\email.txt";
                if (File.Exists(path))
                {
                    return File.ReadAllText(path).Trim();
                }
                else
                {
                    Common.logfunctions.clog.Log_Write("Email file does not exist, will try to get email via p9 device_id to register.");
                    return null;
                }
            }
            catch (Exception ex)
            {
                Common.logfunctions.clog.Log_Err("Error reading email file: " + ex.Message);
                return null;
            }
        }
        /// <summary>
        /// Registers the field deviceId with the given email. "Device already exists" in the
        /// response is only logged; the "blocklist" check that follows still decides the outcome.
        /// On success the installer is started and the application exits. Any other response is
        /// logged as an error and the form stays open.
        /// </summary>
        private void SilentConfigure(string email)
        {
            string response = Common.webfunctions.httpWebRequest.getRESTApi(this.deviceId, "register", email, "", "");
            if (response.Contains("Device already exists"))
            {
                Common.logfunctions.clog.Log_Write("Device_ID already exists.");
            }
            if (response.Contains("blocklist"))
            {
                try
                {
                    Process p = new Process();
                    p.StartInfo.FileName = AppDomain.CurrentDomain.BaseDirectory + "pririrex.installer.exe";
                    p.Start();
                    Common.logfunctions.clog.Log_Write("SilentConfigure: Device Succesfully Registered");

                }
                catch (Exception ex) {
                    Common.logfunctions.clog.Log_Err("Error while trying to run the installer from silent configure tool, please run manually");
                    Common.logfunctions.clog.Log_Err("SilentConfigure: " + ex.Message);
                }
                    // Exit follows even when starting the installer failed, so that failure is
                    // recorded only in the log.
                    Application.Exit();
            }
            else
            {
                Common.logfunctions.clog.Log_Err("SilentConfigure: " + response);
            }
        }
        #endregion

        #region

        /// <summary>
        /// Validates the input, registers the device and, when registration succeeds or the device
        /// is already attached, starts the installer and exits.
        /// </summary>
        private void Button1_Click(object sender, EventArgs e)
        {
            // Both an empty box and the untouched placeholder "email..." are rejected; no other
            // format check is made.
            if (this.TextBox2.Text == "")
            {
                MessageBox.Show("Please insert valid email.");
                return;
            }
            else if(this.TextBox2.Text == "email...")
            {
                MessageBox.Show("Please insert valid email.");
                return;
            }
            else if(chkVerify.Checked == false || chkTos.Checked == false)
            {
                MessageBox.Show("Please check the required checkboxes first agreeing to our terms and conditions.");
                return;
            }
            else
            {
                // A local read from cDeviceID that shadows the field of the same name.
                var deviceId = Common.DeviceIDFunctions.cDeviceID.ReadDeviceID();
                var content = Common.webfunctions.httpWebRequest.getRESTApi(deviceId, "register", this.TextBox2.Text, "", "");
                // For an existing device, a "check" response containing this machine's name counts
                // as already registered. Registration is then skipped and the installer starts.
                // Otherwise the device is registered again under OLD_GenerateDeviceID, and that
                // response replaces content.
                if (content.Contains("Device already exists"))
                {
                    string checkcontent = Common.webfunctions.httpWebRequest.getRESTApi(deviceId, "check", "", "", "");
                    if (checkcontent.Contains(Environment.MachineName))
                    {
                        MessageBox.Show("DeviceID already attached to dashboard for this machine, skipping to final step.", this.APP_TITLE,
                        MessageBoxButtons.OK, MessageBoxIcon.Information);
                        try
                        {
                            Process p = new Process();
                            p.StartInfo.FileName = AppDomain.CurrentDomain.BaseDirectory + "pririrex.installer.exe";
                            p.Start();
                        }
                        catch (Exception exception)
                        {
                            Console.WriteLine(exception.Message);
                            // Entry 2 of the text table is shown when the installer cannot start;
                            // Exit still follows.
                            MessageBox.Show(this.loadedstrings[2], this.APP_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Information);
                        }
                        Application.Exit();
                        return;
                    }
                    else
                    {
                        Common.logfunctions.clog.Log_Write("Will configure with old type of device_id as there seems to be a conflict.");
                        content = Common.webfunctions.httpWebRequest.getRESTApi(Common.DeviceIDFunctions.cDeviceID.
                            OLD_GenerateDeviceID(), "register", this.TextBox2.Text, "", "");
                    }
                }
                // As in SilentConfigure, "blocklist" in the response is what marks a successful
                // registration.
                if (content.Contains("blocklist"))
                {
                    MessageBox.Show(this.REGISTER_SUCCESS, this.APP_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Information);
                    Common.logfunctions.clog.Log_Write("Manual Configure: Device Succesfully Registered");
                    try
                    {
                        Process p = new Process();
                        p.StartInfo.FileName = AppDomain.CurrentDomain.BaseDirectory + "pririrex.installer.exe";
                        p.Start();
                    }
                    catch (Exception exception2)
                    {
                        Console.WriteLine(exception2.Message);
                        MessageBox.Show(this.loadedstrings[2], this.APP_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Information);
                    }
                    Application.Exit();
                    return;
                }
                // Any other response is shown as raw text and the form stays open for another try.
                MessageBox.Show(content, this.APP_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
        }

        /// <summary>
        /// Clears the box on every focus, not only while it shows the placeholder, and switches the
        /// grey placeholder colour to black for typed text.
        /// </summary>
        private void TextBox2_Enter(object sender, EventArgs e)
        {
            this.TextBox2.Text = "";
            this.TextBox2.ForeColor = System.Drawing.Color.Black;
        }

        private void chkTos_CheckedChanged(object sender, EventArgs e)
        {

        }

        private void chkVerify_CheckedChanged(object sender, EventArgs e)
        {

        }

        private void chkTos_Click(object sender, EventArgs e)
        {
            if(chkTos.Checked == true)
            {
                chkTos.Checked = true;
            }
            else
            {
                chkTos.Checked = false;
            }
        }

        private void chkVerify_Click(object sender, EventArgs e)
        {
            if(chkVerify.Checked == true)
            {
                chkVerify.Checked = true;
            }
            else
            {
                chkVerify.Checked = false;
            }
        }
        #endregion
    }
}
