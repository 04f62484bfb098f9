using System;
using System.Diagnostics;
using System.Drawing;
using System.Windows.Forms;

namespace ValneLin.PririRex.Configure
{
    public partial class frmStart : System.Windows.Forms.Form
    {

        private System.ComponentModel.IContainer components = null;

        //Form overrides dispose to clean up the component list.
        [System.Diagnostics.DebuggerNonUserCode()]
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        //NOTE: The following procedure is required by the Windows Form Designer
        //It can be modified using the Windows Form Designer.  
        //Do not modify it using the code editor.
        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmStart));
            this.TextBox1 = new System.Windows.Forms.TextBox();
            this.TextBox2 = new System.Windows.Forms.TextBox();
            this.Button1 = new System.Windows.Forms.Button();
            this.chkTos = new System.Windows.Forms.CheckBox();
            this.chkVerify = new System.Windows.Forms.CheckBox();
            this.PictureBox1 = new System.Windows.Forms.PictureBox();
            ((System.ComponentModel.ISupportInitialize)(this.PictureBox1)).BeginInit();
            this.SuspendLayout();
            //
            //TextBox1
            //
            this.TextBox1.Location = new System.Drawing.Point(0, 103);
            this.TextBox1.Multiline = true;
            this.TextBox1.Name = "TextBox1";
            this.TextBox1.ReadOnly = true;
            this.TextBox1.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.TextBox1.Size = new System.Drawing.Size(471, 234);
            this.TextBox1.TabIndex = 8;
            this.TextBox1.Text = resources.GetString("TextBox1.Text");
            //
            //TextBox2
            //
            this.TextBox2.Font = new System.Drawing.Font("Microsoft Sans Serif", 11.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, System.Convert.ToByte(0));
            this.TextBox2.ForeColor = System.Drawing.Color.FromArgb(64, 64, 64);
            this.TextBox2.Location = new System.Drawing.Point(10, 399);
            this.TextBox2.Name = "TextBox2";
            this.TextBox2.Size = new System.Drawing.Size(454, 24);
            this.TextBox2.TabIndex = 12;
            this.TextBox2.Text = "email...";
            this.TextBox2.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.TextBox2.Enter += new System.EventHandler(this.TextBox2_Enter);
            //
            //Button1
            //
            this.Button1.BackColor = System.Drawing.Color.FromArgb(38, 38, 38);
            this.Button1.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(74, 143, 206);
            this.Button1.FlatAppearance.BorderSize = 2;
            this.Button1.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(64, 64, 64);
            this.Button1.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.Button1.Font = new System.Drawing.Font("Segoe UI", 9.75f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, System.Convert.ToByte(0));
            this.Button1.ForeColor = System.Drawing.Color.White;
            this.Button1.Location = new System.Drawing.Point(9, 429);
            this.Button1.Name = "Button1";
            this.Button1.Size = new System.Drawing.Size(455, 28);
            this.Button1.TabIndex = 11;
            this.Button1.Text = "Register Device";
            this.Button1.UseVisualStyleBackColor = false;
            this.Button1.Click += new System.EventHandler(this.Button1_Click);
            //
            //chkTos
            //
            this.chkTos.AutoSize = true;
            this.chkTos.Location = new System.Drawing.Point(12, 343);
            this.chkTos.Name = "chkTos";
            this.chkTos.Size = new System.Drawing.Size(219, 17);
            this.chkTos.TabIndex = 13;
            this.chkTos.Text = "I accept the above terms and conditions.";
            this.chkTos.UseVisualStyleBackColor = true;
            this.chkTos.CheckedChanged += new System.EventHandler(this.chkTos_CheckedChanged);
            this.chkTos.Click += new System.EventHandler(this.chkTos_Click);
            //
            //chkVerify
            //
            this.chkVerify.Location = new System.Drawing.Point(12, 362);
            this.chkVerify.Name = "chkVerify";
            this.chkVerify.Size = new System.Drawing.Size(452, 31);
            this.chkVerify.TabIndex = 14;
            this.chkVerify.Text = "I understand that for device security purposes, this app has enhanced features suc" + "h as prolonged disabling and uninstallation time.";
            this.chkVerify.UseVisualStyleBackColor = true;
            this.chkVerify.CheckedChanged += new System.EventHandler(this.chkVerify_CheckedChanged);
            this.chkVerify.Click += new System.EventHandler(this.chkVerify_Click);
            //
            //PictureBox1
            //
            this.PictureBox1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch;
            this.PictureBox1.Image = ValneLin.PririRex.Configure.Properties.Resources.main_logo as Image;
            this.PictureBox1.Location = new System.Drawing.Point(0, 0);
            this.PictureBox1.Name = "PictureBox1";
            this.PictureBox1.Size = new System.Drawing.Size(471, 101);
            this.PictureBox1.TabIndex = 7;
            this.PictureBox1.TabStop = false;
            //
            //frmStart
            //
            this.AutoScaleDimensions = new System.Drawing.SizeF(6.0f, 13.0f);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(471, 462);
            this.Controls.Add(this.chkVerify);
            this.Controls.Add(this.chkTos);
            this.Controls.Add(this.TextBox2);
            this.Controls.Add(this.Button1);
            this.Controls.Add(this.TextBox1);
            this.Controls.Add(this.PictureBox1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmStart";
            this.Text = "ValneLin PririRex - Register Device";
            this.Load += new System.EventHandler(this.frmStart_Load);
            ((System.ComponentModel.ISupportInitialize)(this.PictureBox1)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        internal PictureBox PictureBox1;
        internal TextBox TextBox1;
        internal TextBox TextBox2;
        internal Button Button1;

        private CheckBox chkTos;

        private CheckBox chkVerify;
    }
}
