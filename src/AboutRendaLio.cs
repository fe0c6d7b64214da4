/*
 * Shows an about dialog whose value labels are filled at construction from the application's
 * product version, company name, the executable file's creation time and the runtime version. Its
 * button requests a plain-text reply from a configured address with the installed version
 * appended, reads key=value lines from it, and reports whether the advertised version is newer.
 * Its link label hands its own text to Process.Start. Failures of the request or of opening the
 * link are shown as warning boxes instead of propagating.
 */
using System;
using System.Windows.Forms;

namespace Game
{

    public class AboutRendaLio : Form
    {

        // Form overrides dispose to clean up the component list.
        [System.Diagnostics.DebuggerNonUserCode()]
        protected override void Dispose(bool disposing)
        {
            try
            {
                // The finally block runs the base disposal even if disposing the container throws,
                // and components stays null unless something assigns a container to it, hence the
                // check.
                if (disposing && components is object)
                {
                    components.Dispose();
                }
            }
            finally
            {
                base.Dispose(disposing);
            }
        }

        // Required by the Windows Form Designer

        private System.ComponentModel.IContainer components = null;

        // NOTE: The following procedure is required by the Windows Form Designer
        // It can be modified using the Windows Form Designer.  
        // Do not modify it using the code editor.
        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
            _label1 = new Label();
            _label2 = new Label();
            _label3 = new Label();
            _label4 = new Label();
            _label5 = new Label();
            _label6 = new Label();
            _version = new Label();
            _copyright = new Label();
            _buildDate = new Label();
            _fwVersion = new Label();
            _linkLabel1 = new LinkLabel();
            _buttonCheck = new Button();
            SuspendLayout();
            // 
            // Label1
            // 
            _label1.Location = new System.Drawing.Point(8, 20);
            _label1.Name = "_label1";
            _label1.Size = new System.Drawing.Size(104, 16);
            _label1.TabIndex = 0;
            _label1.Text = "Author:";
            // 
            // Label2
            // 
            _label2.Location = new System.Drawing.Point(8, 40);
            _label2.Name = "_label2";
            _label2.Size = new System.Drawing.Size(104, 16);
            _label2.TabIndex = 1;
            _label2.Text = "Version:";
            // 
            // Label3
            // 
            _label3.Location = new System.Drawing.Point(8, 60);
            _label3.Name = "_label3";
            _label3.Size = new System.Drawing.Size(104, 16);
            _label3.TabIndex = 2;
            _label3.Text = "Copyright:";
            // 
            // Label4
            // 
            _label4.Location = new System.Drawing.Point(116, 20);
            _label4.Name = "_label4";
            _label4.Size = new System.Drawing.Size(152, 16);
            _label4.TabIndex = 3;
            _label4.Text = "Alex Morgan";
            // 
            // Label5
            // 
            _label5.Location = new System.Drawing.Point(8, 80);
            _label5.Name = "_label5";
            _label5.Size = new System.Drawing.Size(104, 16);
            _label5.TabIndex = 7;
            _label5.Text = "Framework version:";
            // 
            // Label6
            // 
            _label6.Location = new System.Drawing.Point(8, 100);
            _label6.Name = "_label6";
            _label6.Size = new System.Drawing.Size(104, 16);
            _label6.TabIndex = 10;
            _label6.Text = "Support:";
            // 
            // Version
            // 
            _version.Location = new System.Drawing.Point(116, 40);
            _version.Name = "Version";
            _version.Size = new System.Drawing.Size(72, 16);
            _version.TabIndex = 4;
            // 
            // Copyright
            // 
            _copyright.Location = new System.Drawing.Point(116, 60);
            _copyright.Name = "_copyright";
            _copyright.Size = new System.Drawing.Size(182, 16);
            _copyright.TabIndex = 5;
            // 
            // BuildDate
            // 
            _buildDate.Location = new System.Drawing.Point(232, 40);
            _buildDate.Name = "_buildDate";
            _buildDate.Size = new System.Drawing.Size(136, 16);
            _buildDate.TabIndex = 6;
            // 
            // FWVersion
            // 
            _fwVersion.Location = new System.Drawing.Point(116, 80);
            _fwVersion.Name = "_fwVersion";
            _fwVersion.Size = new System.Drawing.Size(120, 16);
            _fwVersion.TabIndex = 8;
            // 
            // LinkLabel1
            // 
            _linkLabel1.Location = new System.Drawing.Point(116, 100);
            _linkLabel1.Name = "_linkLabel1";
            _linkLabel1.Size = new System.Drawing.Size(260, 16);
            _linkLabel1.TabIndex = 9;
            _linkLabel1.TabStop = true;
            _linkLabel1.Text = "https://www.puzzle-site.example/hanidoku_rendalio.php";
            _linkLabel1.LinkClicked += new LinkLabelLinkClickedEventHandler(LinkLabel1_LinkClicked);
            // 
            // ButtonCheck
            // 
            _buttonCheck.Location = new System.Drawing.Point(116, 128);
            _buttonCheck.Name = "_buttonCheck";
            _buttonCheck.Size = new System.Drawing.Size(124, 23);
            _buttonCheck.TabIndex = 11;
            _buttonCheck.Text = "Check Latest Version";
            _buttonCheck.Click += new EventHandler(ButtonCheck_Click);
            // 
            // AboutRendaLio
            // 
            AutoScaleDimensions = new System.Drawing.SizeF(6.0f, 13.0f);
            AutoScaleMode = AutoScaleMode.Font;
            ClientSize = new System.Drawing.Size(364, 160);
            Controls.Add(_buttonCheck);
            Controls.Add(_label6);
            Controls.Add(_linkLabel1);
            Controls.Add(_fwVersion);
            Controls.Add(_label5);
            Controls.Add(_buildDate);
            Controls.Add(_copyright);
            Controls.Add(_version);
            Controls.Add(_label4);
            Controls.Add(_label3);
            Controls.Add(_label2);
            Controls.Add(_label1);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            Icon = Properties.Resources.RendaLio;
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "AboutRendaLio";
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            Text = "About RendaLio";
            ResumeLayout(false);
            PerformLayout();
        }

        /// <summary>
        /// InitializeComponent creates the labels, so it has to run before the Text assignments
        /// below, or they would dereference null fields.
        /// </summary>
        public AboutRendaLio() : base()
        {

            // This call is required by the Windows Form Designer.
            InitializeComponent();

            // Add any initialization after the InitializeComponent() call
            _version.Text = System.Windows.Forms.Application.ProductVersion;
            _copyright.Text = System.Windows.Forms.Application.CompanyName;
            // The date shown is when the executable file was created on disk, formatted with the
            // full month name, the day without a leading zero and a four-digit year.
            _buildDate.Text = System.IO.File.GetCreationTime(System.Windows.Forms.Application.ExecutablePath).ToString("MMMM d, yyyy");
            _fwVersion.Text = System.Environment.Version.ToString();
        }

        private Label _label1;
        private Label _label2;
        private Label _label3;
        private Label _label4;
        private Label _label5;
        private Label _label6;
        private Label _fwVersion;
        private Label _version;
        private Label _buildDate;
        private Label _copyright;
        private LinkLabel _linkLabel1;
        private Button _buttonCheck;
        private void ButtonCheck_Click(object sender, EventArgs e)
        {
            // The installed version is appended straight after the configured setting with no
            // separator, and a request that cannot be made or answered lands in the catch below.
            string WebAddress = System.Configuration.ConfigurationManager.AppSettings["VersionCheckAddress"] + _version.Text;
            string CurrentVersion = string.Empty;
            string ReleaseDate = string.Empty;
            string Notes = string.Empty;
            System.Net.WebResponse Response = null;
            try
            {
                System.Net.WebRequest Request = System.Net.WebRequest.Create(WebAddress);
                Response = Request.GetResponse();
                System.IO.Stream data = Response.GetResponseStream();
                var enc = System.Text.Encoding.GetEncoding("utf-8");
                System.IO.StreamReader reader = new System.IO.StreamReader(data, enc);
                string text;
                // Each prefix length matches its Substring offset ("CurrentVersion=" is 15
                // characters, "ReleaseDate=" 12, "Notes=" 6), so only the value after '=' is kept,
                // and a repeated key keeps its last value. Lines matching no key are appended to
                // Notes on new lines once Notes holds text; before that, or after an empty Notes=
                // line, they are dropped.
                while (true)
                {
                    text = reader.ReadLine();
                    if (text is null)
                        break;
                    if (text.StartsWith("CurrentVersion="))
                    {
                        CurrentVersion = text.Substring(15);
                    }
                    else if (text.StartsWith("ReleaseDate="))
                    {
                        ReleaseDate = text.Substring(12);
                    }
                    else if (text.StartsWith("Notes="))
                    {
                        Notes = text.Substring(6);
                    }
                    else if (Notes.Length > 0)
                    {
                        Notes = Notes + System.Environment.NewLine + text;
                    }
                }
                reader.Close();
            }
            // Catch any exception,  such as unable to establish a connection.
            catch (Exception ex)
            {
                System.Windows.Forms.MessageBox.Show(ex.Message, "Check Latest Version", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning);
                return;
            }
            finally
            {
                // Running in finally, this releases the response on the success path and also
                // after the return inside catch.
                if (Response is object)
                    Response.Close();
            }
            // A reply that reads as a version is compared part by part, a missing part counting as 0.
            Func<string, string> fourParts = v => string.Join(".", (v + ".0.0.0").Split('.'), 0, 4);
            // An empty CurrentVersion means the reply had no CurrentVersion line, or only an empty
            // one.
            if (CurrentVersion.Length == 0)
            {
                System.Windows.Forms.MessageBox.Show("Unable to obtain release information. Check your internet connection.", "Check Latest Version", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning);
            }
            else if (CurrentVersion == _version.Text || Version.TryParse(fourParts(CurrentVersion), out Version latest)
                && Version.TryParse(fourParts(_version.Text), out Version installed) && latest <= installed)
            {
                System.Windows.Forms.MessageBox.Show("Your Version of RendaLio is up to date", "Check Latest Version", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information);
            }
            else
            {
                System.Windows.Forms.MessageBox.Show("A more recent version " + CurrentVersion + " is available for download since " + ReleaseDate + "." + System.Environment.NewLine + "Notes:" + System.Environment.NewLine + Notes, "Check Latest Version", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information);
            }
        }

        private void LinkLabel1_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            try
            {
                // The link's displayed text is the target that gets opened, so changing that text
                // changes where a click goes.
                System.Diagnostics.Process.Start(_linkLabel1.Text);
            }
            catch (Exception ex)
            {
                System.Windows.Forms.MessageBox.Show(ex.Message, "Browser Error", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning);
            }
        }
    }
}
