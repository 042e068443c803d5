/*
 * Edits the client settings and applies them. The Load handler fills the form from the in-memory
 * config and the exam settings, and hides fields in the reduced mode. On OK, btnOK_Click checks
 * the image paths, snapshots the current config values and writes the new ones. It then calls
 * SaveSettings, which updates the encrypted DortaVel.ini, copies the chosen images and refreshes
 * the proxy settings. SaveSettings then reloads the config and restarts the exam service; if
 * anything throws, the snapshot is put back. SaveServerName and ShowServerName convert between the
 * stored URL and the shorter text the user edits.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Text;
using System.Windows.Forms;

namespace DORTAVEL
{
	/// <summary>
	/// Settings dialog. When _ProcessType is ManagerIP, only the server address is edited and saved; the
	/// port, language, logo, image and upload fields are hidden and left out of the file.
	/// </summary>
	public class frmConfig : baseForm
	{
		/// <summary>
		/// ManagerIP selects the reduced, server-address-only mode; every other value shows and
		/// saves all fields.
		/// </summary>
		private int _ProcessType;
		private IContainer components;
		private Label labServerName;
		private Label labDefaultLogo;
		/// <summary>
		/// Holds the language, logo, image and upload-method rows; hidden in the reduced mode and
		/// disabled while saving.
		/// </summary>
		private GroupBox groupBox1;
		private Label labSystemName;
		private Label labBackground;
		private TextBox txtSpecifiedSysName;
		private TextBox txtSpecifiedBackground;
		private ComboBox cmbDefaultLogo;
		private Label labPort;
		private TextBox txtServerName;
		private TextBox txtPort;
		/// <summary>
		/// Holds the OK and Cancel buttons; the Load handler moves it up in the reduced mode.
		/// </summary>
		private Panel panel2;
		private Button btnOK;
		private Button btnCancel;
		private Button btnSelectFile2;
		private Button btnSelectFile1;
		private StatusStrip statusStrip1;
		private ToolStripStatusLabel toolStripStatusLabel1;
		private OpenFileDialog openFileDialog1;
		/// <summary>
		/// Holds the server and port rows; disabled while a save is running so the input cannot
		/// change mid-save.
		/// </summary>
		private SplitContainer splitContainer1;
		private SplitContainer splitContainer2;
		private Label labUILanguage;
		private ComboBox cmbUILanguage;
		private Label labUploadMethod;
		/// <summary>
		/// Its selected index, 0 or 1, is what gets stored as the UploadMethod setting.
		/// </summary>
		private ComboBox cmbUploadMethod;

		/// <summary>
		/// InitializeComponent must run first because SetUILanguage writes into the controls it
		/// creates.
		/// </summary>
		public frmConfig(int ProcessType)
		{
			this.InitializeComponent();
			this._ProcessType = ProcessType;
			this.SetUILanguage();
		}

		/// <summary>
		/// Reads every caption from the resource section FORM_SystemSettings. The upload list is
		/// rebuilt with exactly two entries, so a stored UploadMethod of 0 or 1 maps straight onto
		/// a list position.
		/// </summary>
		private void SetUILanguage()
		{
			this.Text = modSystem.myResource.GetString("FORM_SystemSettings", "FRM_TEXT");
			this.labServerName.Text = modSystem.myResource.GetString("FORM_SystemSettings", "LAB_ServerName");
			this.labPort.Text = modSystem.myResource.GetString("FORM_SystemSettings", "LAB_Port");
			this.labUILanguage.Text = modSystem.myResource.GetString("FORM_SystemSettings", "LAB_UILanguage");
			this.labDefaultLogo.Text = modSystem.myResource.GetString("FORM_SystemSettings", "LAB_DefaultLogo");
			this.labBackground.Text = modSystem.myResource.GetString("FORM_SystemSettings", "LAB_Background");
			this.labSystemName.Text = modSystem.myResource.GetString("FORM_SystemSettings", "LAB_SystemName");
			this.labUploadMethod.Text = modSystem.myResource.GetString("FORM_SystemSettings", "LAB_UploadMethod");
			this.cmbUploadMethod.Items.Clear();
			this.cmbUploadMethod.Items.Add(modSystem.myResource.GetString("FORM_SystemSettings", "CMB_UploadMethod0"));
			this.cmbUploadMethod.Items.Add(modSystem.myResource.GetString("FORM_SystemSettings", "CMB_UploadMethod1"));
			this.btnOK.Text = modSystem.myResource.GetString("FORM_SystemSettings", "BTN_OK");
			this.btnCancel.Text = modSystem.myResource.GetString("FORM_SystemSettings", "BTN_Cancel");
		}

		private void frmConfig_Load(object sender, EventArgs e)
		{
			// In reduced mode the buttons move up to the port row, and the form shrinks to fit
			// them plus a fixed 68-pixel margin.
			if (this._ProcessType == (int)DortaVelCommon.myEnumerator.ConfigFormStartPage.ManagerIP)
			{
				this.labPort.Visible = false;
				this.txtPort.Visible = false;
				this.groupBox1.Visible = false;
				this.panel2.Top = this.txtPort.Top;
				this.Height = this.panel2.Top + this.panel2.Height + 68;
			}
			// Runs after the possible shrink above, so the size is fixed at the final height and
			// the dialog cannot be resized.
			this.MaximumSize = base.Size;
			this.MinimumSize = base.Size;
			this.txtServerName.Text = this.ShowServerName(modSystem.myConfig.sServerURL);
			this.txtPort.Text = modSystem.myConfig.sLocalPort;
			// Empty entries, such as one after a trailing "|", are skipped. Items are upper-cased
			// and matched case-insensitively, so a stored logo "tqc" selects "TQC". If nothing
			// matches, no item is selected and OK saves an empty logo.
			string[] sItemClasses = DortaVelCommon.Common.GetExamSetting("Initialize", "ItemClass", "TQC|ITE|DTL|CHM|RSG|TLT|IAFT|BBB|OPC").Split(new char[] { '|' });
			this.cmbDefaultLogo.Items.Clear();
			foreach (string sItemClass in sItemClasses)
			{
				if ((sItemClass ?? "") != "")
				{
					this.cmbDefaultLogo.Items.Add(sItemClass.ToUpper());
					if (modSystem.myConfig.sDefaultLogo.ToUpper() == sItemClass.ToUpper())
					{
						this.cmbDefaultLogo.SelectedIndex = this.cmbDefaultLogo.Items.Count - 1;
					}
				}
			}
			this.txtSpecifiedBackground.Text = DortaVelCommon.Common.GetExamSetting("ExamClient", "SpecifiedBackgrondImage", "");
			this.txtSpecifiedSysName.Text = DortaVelCommon.Common.GetExamSetting("ExamClient", "SpecifiedSysNameImage", "");
			string[] sLanguages = DortaVelCommon.Common.GetExamSetting("Initialize", "UILanguageList", "en-us|zh-tw").Split(new char[] { '|' });
			this.cmbUILanguage.Items.Clear();
			foreach (string sLanguage in sLanguages)
			{
				if ((sLanguage ?? "") != "")
				{
					this.cmbUILanguage.Items.Add(sLanguage);
					// Unlike the logo list, this match is case-sensitive, so "EN-US" would not
					// select "en-us".
					if (modSystem.myConfig.sUILanguage == sLanguage)
					{
						this.cmbUILanguage.SelectedIndex = this.cmbUILanguage.Items.Count - 1;
					}
				}
			}
			// The stored number is used directly as the list position.
			this.cmbUploadMethod.SelectedIndex = Convert.ToInt32(DortaVelCommon.Common.GetExamSetting("ExamClient", "UploadMethod", "0"));
		}

		private void btnOK_Click(object sender, EventArgs e)
		{
			// Reduced mode saves only the server address and restores only that field on failure.
			if (this._ProcessType == (int)DortaVelCommon.myEnumerator.ConfigFormStartPage.ManagerIP)
			{
				this.Cursor = Cursors.WaitCursor;
				this.splitContainer1.Enabled = false;
				this.panel2.Enabled = false;
				this.toolStripStatusLabel1.Text = "";
				// Kept so that a failed save leaves the in-memory address as it was.
				string sServerURL = modSystem.myConfig.sServerURL;
				try
				{
					modSystem.myConfig.sServerURL = this.SaveServerName(this.txtServerName.Text.Trim());
					this.SaveSettings();
					this.Cursor = Cursors.Default;
					base.DialogResult = DialogResult.OK;
					base.Close();
				}
				catch (Exception exception)
				{
					modSystem.myConfig.sServerURL = sServerURL;
					this.Cursor = Cursors.Default;
					modSystem.myLog.WriteLog("frmConfig.btnOK_Click() : " + exception.Message);
					MessageBox.Show(exception.Message, modSystem.myResource.GetString("APPLICATION", "AppName"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				}
				finally
				{
					this.splitContainer1.Enabled = true;
					this.panel2.Enabled = true;
				}
			}
			else
			{
				// Empty image paths are allowed; only a non-empty path to a missing file stops the
				// save, before any control is disabled.
				if ((this.txtSpecifiedBackground.Text != "") && !File.Exists(this.txtSpecifiedBackground.Text))
				{
					MessageBox.Show(string.Format(modSystem.myResource.GetString("FORM_SystemSettings", "MSG_FileNotExist"), this.txtSpecifiedBackground.Text), modSystem.myResource.GetString("APPLICATION", "AppName"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
					this.txtSpecifiedBackground.Focus();
					return;
				}
				if ((this.txtSpecifiedSysName.Text != "") && !File.Exists(this.txtSpecifiedSysName.Text))
				{
					MessageBox.Show(string.Format(modSystem.myResource.GetString("FORM_SystemSettings", "MSG_FileNotExist"), this.txtSpecifiedSysName.Text), modSystem.myResource.GetString("APPLICATION", "AppName"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
					this.txtSpecifiedSysName.Focus();
					return;
				}
				this.Cursor = Cursors.WaitCursor;
				this.splitContainer1.Enabled = false;
				this.groupBox1.Enabled = false;
				this.panel2.Enabled = false;
				this.toolStripStatusLabel1.Text = "";
				// Snapshot of every config value the try block overwrites, restored in the catch
				// below.
				string sServerURL = modSystem.myConfig.sServerURL;
				string sLocalPort = modSystem.myConfig.sLocalPort;
				string sDefaultLogo = modSystem.myConfig.sDefaultLogo;
				string sUILanguage = modSystem.myConfig.sUILanguage;
				int mUploadMethod = modSystem.myConfig.mUploadMethod;
				try
				{
					modSystem.myConfig.sServerURL = this.SaveServerName(this.txtServerName.Text.Trim());
					modSystem.myConfig.sLocalPort = this.txtPort.Text.Trim();
					modSystem.myConfig.sUILanguage = this.cmbUILanguage.Text;
					modSystem.myConfig.sDefaultLogo = this.cmbDefaultLogo.Text;
					modSystem.myConfig.mUploadMethod = this.cmbUploadMethod.SelectedIndex;
					this.SaveSettings();
					this.Cursor = Cursors.Default;
					base.DialogResult = DialogResult.OK;
					base.Close();
				}
				catch (Exception exception)
				{
					modSystem.myConfig.sServerURL = sServerURL;
					modSystem.myConfig.sLocalPort = sLocalPort;
					modSystem.myConfig.sDefaultLogo = sDefaultLogo;
					modSystem.myConfig.sUILanguage = sUILanguage;
					modSystem.myConfig.mUploadMethod = mUploadMethod;
					this.Cursor = Cursors.Default;
					modSystem.myLog.WriteLog("frmConfig.btnOK_Click() : " + exception.Message);
					MessageBox.Show(exception.Message, modSystem.myResource.GetString("APPLICATION", "AppName"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				}
				finally
				{
					this.splitContainer1.Enabled = true;
					this.groupBox1.Enabled = true;
					this.panel2.Enabled = true;
				}
			}
		}

		private void btnCancel_Click(object sender, EventArgs e)
		{
			base.DialogResult = DialogResult.Cancel;
			base.Close();
		}

		/// <summary>
		/// Works in this order: log a summary, then decrypt the ini into a temporary UTF-8 file and
		/// write each key there. Next, re-encrypt that text back over DortaVel.ini. In full mode
		/// the chosen images are copied, then the proxy host is updated. Last, the config is
		/// rebuilt from the file and the exam service is restarted, so the service runs with the
		/// new values.
		/// </summary>
		private void SaveSettings()
		{
			StringBuilder builder = new StringBuilder();
			builder.AppendLine("MainURL = " + modSystem.myConfig.sServerURL);
			if (this._ProcessType != (int)DortaVelCommon.myEnumerator.ConfigFormStartPage.ManagerIP)
			{
				builder.AppendLine("LocalPort = " + modSystem.myConfig.sLocalPort);
				builder.AppendLine("UILanguage = " + modSystem.myConfig.sUILanguage);
				builder.AppendLine("DefaultLogo = " + modSystem.myConfig.sDefaultLogo);
				builder.AppendLine("SpecifiedBackgrondImage = " + this.txtSpecifiedBackground.Text);
				builder.AppendLine("SpecifiedSysNameImage = " + this.txtSpecifiedSysName.Text);
			}
			modSystem.myLog.WriteLog("frmConfig.SaveSettings() : " + builder.ToString());
			builder.Clear();
			string path = AppDomain.CurrentDomain.BaseDirectory + @"DortaVel.ini";
			// The ini is stored encrypted, so SetExamSetting works on a decrypted temporary copy.
			string sIniText = File.ReadAllText(path, Encoding.ASCII);
			string tempFileName = Path.GetTempFileName();
			File.WriteAllText(tempFileName, DortaVelCommon.Common.StringDecrypt(sIniText), Encoding.UTF8);
			DortaVelCommon.Common.SetExamSetting("WebAPI", "MainURL", modSystem.myConfig.sServerURL, tempFileName);
			if (this._ProcessType != (int)DortaVelCommon.myEnumerator.ConfigFormStartPage.ManagerIP)
			{
				DortaVelCommon.Common.SetExamSetting("ExamClient", "LocalPort", modSystem.myConfig.sLocalPort, tempFileName);
				DortaVelCommon.Common.SetExamSetting("Initialize", "UILanguage", modSystem.myConfig.sUILanguage, tempFileName);
				DortaVelCommon.Common.SetExamSetting("ExamClient", "DefaultLogo", modSystem.myConfig.sDefaultLogo, tempFileName);
				DortaVelCommon.Common.SetExamSetting("ExamClient", "SpecifiedBackgrondImage", this.txtSpecifiedBackground.Text, tempFileName);
				DortaVelCommon.Common.SetExamSetting("ExamClient", "SpecifiedSysNameImage", this.txtSpecifiedSysName.Text, tempFileName);
				DortaVelCommon.Common.SetExamSetting("ExamClient", "UploadMethod", this.cmbUploadMethod.SelectedIndex.ToString(), tempFileName);
			}
			// The edited text is read back and the temporary file removed before encrypting over
			// the original.
			sIniText = File.ReadAllText(tempFileName, Encoding.UTF8);
			File.Delete(tempFileName);
			File.WriteAllText(path, DortaVelCommon.Common.StringEncrypt(sIniText), Encoding.ASCII);
			if (this._ProcessType != (int)DortaVelCommon.myEnumerator.ConfigFormStartPage.ManagerIP)
			{
				string sImageFile = this.txtSpecifiedBackground.Text;
				string sUserDefinedFolder = AppDomain.CurrentDomain.BaseDirectory + @"BMP\UserDefined\";
				string targetPath = "";
				// Copies the image into BMP\UserDefined, overwriting any file of the same name.
				// The copy is skipped when the path already points at that target.
				if ((sImageFile != "") && File.Exists(sImageFile))
				{
					targetPath = sUserDefinedFolder + Path.GetFileName(sImageFile);
					if (sImageFile != targetPath)
					{
						if (!Directory.Exists(sUserDefinedFolder))
						{
							Directory.CreateDirectory(sUserDefinedFolder);
						}
						File.Copy(sImageFile, targetPath, true);
					}
				}
				sImageFile = this.txtSpecifiedSysName.Text;
				if ((sImageFile != "") && File.Exists(sImageFile))
				{
					targetPath = sUserDefinedFolder + Path.GetFileName(sImageFile);
					if (sImageFile != targetPath)
					{
						if (!Directory.Exists(sUserDefinedFolder))
						{
							Directory.CreateDirectory(sUserDefinedFolder);
						}
						File.Copy(sImageFile, targetPath, true);
					}
				}
			}
			string sServerURL = modSystem.myConfig.sServerURL;
			if (sServerURL != "")
			{
				if (sServerURL.ToLower().StartsWith("http://"))
				{
					sServerURL = sServerURL.Substring(7);
				}
				if (sServerURL != "")
				{
					sServerURL = sServerURL.Substring(0, sServerURL.Length - 1);
				}
				if ((sServerURL != "") && (sServerURL.LastIndexOf(":") > 0))
				{
					sServerURL = sServerURL.Substring(0, sServerURL.LastIndexOf(":"));
				}
				if (sServerURL != "")
				{
					// When the security proxy is running, it is switched off around
					// SaveProxySettings and switched on again afterwards.
					if (modSystem.myConfig.bRunSecurityProxy)
					{
						modSystem.SetProxy(false);
					}
					modSystem.myConfig.SaveProxySettings(sServerURL);
					if (modSystem.myConfig.bRunSecurityProxy)
					{
						modSystem.SetProxy(true);
					}
				}
			}
			modSystem.myLog.WriteLog("frmConfig.SaveSettings(): Ready to Reload DORTAVEL.INI");
			// A fresh SystemConfig replaces the edited object, so the values used below come from
			// the file just written.
			modSystem.myConfig = new SystemConfig();
			modSystem.myLog.WriteLog("Save " + modSystem.myConfig.sServiceConfigFile);
			modSystem.myConfig.SaveExamServiceSettings(modSystem.myConfig.sServiceConfigFile);
			modSystem.myLog.WriteLog("Stop " + modSystem.myConfig.sExamServiceName);
			// Stopping only when running, then always starting, makes this a restart that also
			// works when the service was stopped.
			if (DortaVelCommon.WSFunctions.IsServiceRunning(modSystem.myConfig.sExamServiceName))
			{
				DortaVelCommon.WSFunctions.StopService(modSystem.myConfig.sExamServiceName);
			}
			DortaVelCommon.WSFunctions.StartService(modSystem.myConfig.sExamServiceName);
			modSystem.myLog.WriteLog("frmConfig.SaveSettings(): Done.");
		}

		/// <summary>
		/// Shared by both "..." buttons; the sender's Name picks which text box receives the path.
		/// A cancelled dialog leaves fileName empty, so the matching text box is cleared.
		/// </summary>
		private void btnSelectFile_Click(object sender, EventArgs e)
		{
			string fileName = "";
			this.openFileDialog1.Reset();
			this.openFileDialog1.Filter = "Image Files(*.BMP;*.JPG;*.PNG)|*.BMP;*.JPG;*.PNG";
			this.openFileDialog1.Title = modSystem.myResource.GetString("FORM_SystemSettings", "MSG_SelectFile");
			this.openFileDialog1.InitialDirectory = Application.StartupPath;
			if ((this.openFileDialog1.ShowDialog(this) != DialogResult.Cancel) && (this.openFileDialog1.FileName != ""))
			{
				fileName = this.openFileDialog1.FileName;
			}
			string name = ((Button)sender).Name;
			if (!(name == "btnSelectFile1"))
			{
				if (name != "btnSelectFile2")
				{
					return;
				}
				this.txtSpecifiedSysName.Text = fileName;
			}
			else
			{
				this.txtSpecifiedBackground.Text = fileName;
			}
		}

		private void txtServerName_Leave(object sender, EventArgs e)
		{
		}

		private string SaveServerName(string sInput)
		{
			string str = sInput;
			if (str == "")
			{
				return "";
			}
			if (!str.ToLower().StartsWith("http://"))
			{
				str = "http://" + str;
			}
			if (!str.EndsWith("/"))
			{
				str = str + "/";
			}
			return str;
		}

		private string ShowServerName(string sInput)
		{
			string str = sInput;
			if (str == "")
			{
				return "";
			}
			if (str.ToLower().StartsWith("http://"))
			{
				str = str.Substring(7);
			}
			if (str.EndsWith(":80/"))
			{
				str = str.Replace(":80/", "");
			}
			if (str.EndsWith("/"))
			{
				// Only the trailing "/" is dropped, so a path such as "host/app/" is shown as
				// "host/app".
				str = str.Substring(0, str.Length - 1);
			}
			return str;
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && (this.components != null))
			{
				this.components.Dispose();
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Builds the layout. splitContainer1 holds the server and port rows, and groupBox1 holds
		/// splitContainer2 with labels on the left and inputs on the right. panel2 holds the
		/// buttons. The caption texts set here are replaced by SetUILanguage.
		/// </summary>
		private void InitializeComponent()
		{
			this.labServerName = new Label();
			this.labDefaultLogo = new Label();
			this.groupBox1 = new GroupBox();
			this.splitContainer2 = new SplitContainer();
			this.labUILanguage = new Label();
			this.labBackground = new Label();
			this.labSystemName = new Label();
			this.cmbUILanguage = new ComboBox();
			this.cmbDefaultLogo = new ComboBox();
			this.btnSelectFile2 = new Button();
			this.txtSpecifiedBackground = new TextBox();
			this.btnSelectFile1 = new Button();
			this.txtSpecifiedSysName = new TextBox();
			this.labPort = new Label();
			this.txtServerName = new TextBox();
			this.txtPort = new TextBox();
			this.panel2 = new Panel();
			this.btnOK = new Button();
			this.btnCancel = new Button();
			this.statusStrip1 = new StatusStrip();
			this.toolStripStatusLabel1 = new ToolStripStatusLabel();
			this.openFileDialog1 = new OpenFileDialog();
			this.splitContainer1 = new SplitContainer();
			this.labUploadMethod = new Label();
			this.cmbUploadMethod = new ComboBox();
			this.groupBox1.SuspendLayout();
			((ISupportInitialize)this.splitContainer2).BeginInit();
			this.splitContainer2.Panel1.SuspendLayout();
			this.splitContainer2.Panel2.SuspendLayout();
			this.splitContainer2.SuspendLayout();
			this.panel2.SuspendLayout();
			this.statusStrip1.SuspendLayout();
			((ISupportInitialize)this.splitContainer1).BeginInit();
			this.splitContainer1.Panel1.SuspendLayout();
			this.splitContainer1.Panel2.SuspendLayout();
			this.splitContainer1.SuspendLayout();
			base.SuspendLayout();
			this.labServerName.AutoSize = true;
			this.labServerName.Location = new Point(19, 6);
			this.labServerName.Margin = new Padding(4, 0, 4, 0);
			this.labServerName.Name = "labServerName";
			this.labServerName.Size = new Size(95, 19);
			this.labServerName.TabIndex = 0;
			this.labServerName.Text = "伺服器位址 : ";
			this.labDefaultLogo.AutoSize = true;
			this.labDefaultLogo.Location = new Point(19, 51);
			this.labDefaultLogo.Margin = new Padding(4, 0, 4, 0);
			this.labDefaultLogo.Name = "labDefaultLogo";
			this.labDefaultLogo.Size = new Size(110, 19);
			this.labDefaultLogo.TabIndex = 1;
			this.labDefaultLogo.Text = "預設認證背景 : ";
			this.groupBox1.Controls.Add(this.splitContainer2);
			this.groupBox1.Location = new Point(10, 91);
			this.groupBox1.Name = "groupBox1";
			this.groupBox1.Size = new Size(577, 213);
			this.groupBox1.TabIndex = 2;
			this.groupBox1.TabStop = false;
			this.splitContainer2.IsSplitterFixed = true;
			this.splitContainer2.Location = new Point(6, 16);
			this.splitContainer2.Name = "splitContainer2";
			this.splitContainer2.Panel1.Controls.Add(this.labUploadMethod);
			this.splitContainer2.Panel1.Controls.Add(this.labUILanguage);
			this.splitContainer2.Panel1.Controls.Add(this.labDefaultLogo);
			this.splitContainer2.Panel1.Controls.Add(this.labBackground);
			this.splitContainer2.Panel1.Controls.Add(this.labSystemName);
			this.splitContainer2.Panel2.Controls.Add(this.cmbUploadMethod);
			this.splitContainer2.Panel2.Controls.Add(this.cmbUILanguage);
			this.splitContainer2.Panel2.Controls.Add(this.cmbDefaultLogo);
			this.splitContainer2.Panel2.Controls.Add(this.btnSelectFile2);
			this.splitContainer2.Panel2.Controls.Add(this.txtSpecifiedBackground);
			this.splitContainer2.Panel2.Controls.Add(this.btnSelectFile1);
			this.splitContainer2.Panel2.Controls.Add(this.txtSpecifiedSysName);
			this.splitContainer2.Size = new Size(564, 190);
			this.splitContainer2.SplitterDistance = 188;
			this.splitContainer2.TabIndex = 10;
			this.splitContainer2.TabStop = false;
			this.labUILanguage.AutoSize = true;
			this.labUILanguage.Location = new Point(19, 13);
			this.labUILanguage.Margin = new Padding(4, 0, 4, 0);
			this.labUILanguage.Name = "labUILanguage";
			this.labUILanguage.Size = new Size(84, 19);
			this.labUILanguage.TabIndex = 4;
			this.labUILanguage.Text = "顯示語系：";
			this.labBackground.AutoSize = true;
			this.labBackground.Location = new Point(18, 87);
			this.labBackground.Margin = new Padding(4, 0, 4, 0);
			this.labBackground.Name = "labBackground";
			this.labBackground.Size = new Size(140, 19);
			this.labBackground.TabIndex = 2;
			this.labBackground.Text = "指定認證背景圖檔 : ";
			this.labSystemName.AutoSize = true;
			this.labSystemName.Location = new Point(18, 120);
			this.labSystemName.Margin = new Padding(4, 0, 4, 0);
			this.labSystemName.Name = "labSystemName";
			this.labSystemName.Size = new Size(140, 19);
			this.labSystemName.TabIndex = 3;
			this.labSystemName.Text = "指定系統名稱圖檔 : ";
			this.cmbUILanguage.DropDownStyle = ComboBoxStyle.DropDownList;
			this.cmbUILanguage.FormattingEnabled = true;
			this.cmbUILanguage.Location = new Point(14, 10);
			this.cmbUILanguage.Name = "cmbUILanguage";
			this.cmbUILanguage.Size = new Size(142, 27);
			this.cmbUILanguage.TabIndex = 6;
			this.cmbDefaultLogo.DropDownStyle = ComboBoxStyle.DropDownList;
			this.cmbDefaultLogo.FormattingEnabled = true;
			this.cmbDefaultLogo.Location = new Point(13, 48);
			this.cmbDefaultLogo.Name = "cmbDefaultLogo";
			this.cmbDefaultLogo.Size = new Size(142, 27);
			this.cmbDefaultLogo.TabIndex = 7;
			this.btnSelectFile2.Font = new Font("新細明體", 9f, FontStyle.Regular, GraphicsUnit.Point, 136);
			this.btnSelectFile2.Location = new Point(344, 118);
			this.btnSelectFile2.Name = "btnSelectFile2";
			this.btnSelectFile2.Size = new Size(23, 21);
			this.btnSelectFile2.TabIndex = 11;
			this.btnSelectFile2.TabStop = false;
			this.btnSelectFile2.Text = "...";
			this.btnSelectFile2.UseVisualStyleBackColor = true;
			this.btnSelectFile2.Click += new EventHandler(this.btnSelectFile_Click);
			this.txtSpecifiedBackground.Location = new Point(13, 84);
			this.txtSpecifiedBackground.Name = "txtSpecifiedBackground";
			this.txtSpecifiedBackground.Size = new Size(325, 27);
			this.txtSpecifiedBackground.TabIndex = 8;
			this.btnSelectFile1.Font = new Font("新細明體", 9f, FontStyle.Regular, GraphicsUnit.Point, 136);
			this.btnSelectFile1.Location = new Point(344, 88);
			this.btnSelectFile1.Name = "btnSelectFile1";
			this.btnSelectFile1.Size = new Size(23, 21);
			this.btnSelectFile1.TabIndex = 9;
			this.btnSelectFile1.TabStop = false;
			this.btnSelectFile1.Text = "...";
			this.btnSelectFile1.UseVisualStyleBackColor = true;
			this.btnSelectFile1.Click += new EventHandler(this.btnSelectFile_Click);
			this.txtSpecifiedSysName.Location = new Point(14, 117);
			this.txtSpecifiedSysName.Name = "txtSpecifiedSysName";
			this.txtSpecifiedSysName.Size = new Size(324, 27);
			this.txtSpecifiedSysName.TabIndex = 10;
			this.labPort.AutoSize = true;
			this.labPort.Location = new Point(19, 45);
			this.labPort.Margin = new Padding(4, 0, 4, 0);
			this.labPort.Name = "labPort";
			this.labPort.Size = new Size(139, 19);
			this.labPort.TabIndex = 3;
			this.labPort.Text = "本機測驗服務Port : ";
			this.txtServerName.Location = new Point(14, 3);
			this.txtServerName.Name = "txtServerName";
			this.txtServerName.Size = new Size(325, 27);
			this.txtServerName.TabIndex = 4;
			this.txtServerName.Leave += new EventHandler(this.txtServerName_Leave);
			this.txtPort.Location = new Point(14, 42);
			this.txtPort.Name = "txtPort";
			this.txtPort.Size = new Size(142, 27);
			this.txtPort.TabIndex = 5;
			this.panel2.Controls.Add(this.btnOK);
			this.panel2.Controls.Add(this.btnCancel);
			this.panel2.Location = new Point(177, 310);
			this.panel2.Name = "panel2";
			this.panel2.Size = new Size(253, 41);
			this.panel2.TabIndex = 12;
			this.btnOK.BackColor = Color.LightSteelBlue;
			this.btnOK.Font = new Font("微軟正黑體", 12f, FontStyle.Regular, GraphicsUnit.Point, 136);
			this.btnOK.Location = new Point(17, 6);
			this.btnOK.Name = "btnOK";
			this.btnOK.Size = new Size(95, 32);
			this.btnOK.TabIndex = 12;
			this.btnOK.UseVisualStyleBackColor = false;
			this.btnOK.Click += new EventHandler(this.btnOK_Click);
			this.btnCancel.BackColor = SystemColors.ControlLight;
			this.btnCancel.Font = new Font("微軟正黑體", 11.25f, FontStyle.Regular, GraphicsUnit.Point, 136);
			this.btnCancel.Location = new Point(142, 6);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new Size(95, 32);
			this.btnCancel.TabIndex = 13;
			this.btnCancel.UseVisualStyleBackColor = false;
			this.btnCancel.Click += new EventHandler(this.btnCancel_Click);
			this.statusStrip1.Items.AddRange(new ToolStripItem[] { this.toolStripStatusLabel1 });
			this.statusStrip1.Location = new Point(0, 358);
			this.statusStrip1.Name = "statusStrip1";
			this.statusStrip1.Size = new Size(598, 22);
			this.statusStrip1.TabIndex = 14;
			this.statusStrip1.Text = "statusStrip1";
			this.toolStripStatusLabel1.ForeColor = Color.Blue;
			this.toolStripStatusLabel1.Name = "toolStripStatusLabel1";
			this.toolStripStatusLabel1.Size = new Size(0, 17);
			this.openFileDialog1.FileName = "openFileDialog1";
			this.splitContainer1.IsSplitterFixed = true;
			this.splitContainer1.Location = new Point(16, 12);
			this.splitContainer1.Name = "splitContainer1";
			this.splitContainer1.Panel1.Controls.Add(this.labServerName);
			this.splitContainer1.Panel1.Controls.Add(this.labPort);
			this.splitContainer1.Panel2.Controls.Add(this.txtServerName);
			this.splitContainer1.Panel2.Controls.Add(this.txtPort);
			this.splitContainer1.Size = new Size(564, 73);
			this.splitContainer1.SplitterDistance = 188;
			this.splitContainer1.TabIndex = 6;
			this.splitContainer1.TabStop = false;
			this.labUploadMethod.AutoSize = true;
			this.labUploadMethod.Location = new Point(19, 153);
			this.labUploadMethod.Margin = new Padding(4, 0, 4, 0);
			this.labUploadMethod.Name = "labUploadMethod";
			this.labUploadMethod.Size = new Size(125, 19);
			this.labUploadMethod.TabIndex = 5;
			this.labUploadMethod.Text = "作答檔上傳方式 : ";
			this.cmbUploadMethod.DropDownStyle = ComboBoxStyle.DropDownList;
			this.cmbUploadMethod.FormattingEnabled = true;
			this.cmbUploadMethod.Location = new Point(14, 150);
			this.cmbUploadMethod.Name = "cmbUploadMethod";
			this.cmbUploadMethod.Size = new Size(324, 27);
			this.cmbUploadMethod.TabIndex = 12;
			base.AutoScaleDimensions = new SizeF(9f, 19f);
			base.AutoScaleMode = AutoScaleMode.Font;
			base.ClientSize = new Size(598, 380);
			base.Controls.Add(this.panel2);
			base.Controls.Add(this.splitContainer1);
			base.Controls.Add(this.statusStrip1);
			base.Controls.Add(this.groupBox1);
			this.Font = new Font("微軟正黑體", 11.25f, FontStyle.Regular, GraphicsUnit.Point, 136);
			base.FormBorderStyle = FormBorderStyle.FixedDialog;
			base.Margin = new Padding(4, 5, 4, 5);
			base.Name = "frmConfig";
			this.Text = "System Settings";
			base.Load += new EventHandler(this.frmConfig_Load);
			this.groupBox1.ResumeLayout(false);
			this.splitContainer2.Panel1.ResumeLayout(false);
			this.splitContainer2.Panel1.PerformLayout();
			this.splitContainer2.Panel2.ResumeLayout(false);
			this.splitContainer2.Panel2.PerformLayout();
			((ISupportInitialize)this.splitContainer2).EndInit();
			this.splitContainer2.ResumeLayout(false);
			this.panel2.ResumeLayout(false);
			this.statusStrip1.ResumeLayout(false);
			this.statusStrip1.PerformLayout();
			this.splitContainer1.Panel1.ResumeLayout(false);
			this.splitContainer1.Panel1.PerformLayout();
			this.splitContainer1.Panel2.ResumeLayout(false);
			this.splitContainer1.Panel2.PerformLayout();
			((ISupportInitialize)this.splitContainer1).EndInit();
			this.splitContainer1.ResumeLayout(false);
			base.ResumeLayout(false);
			base.PerformLayout();
		}
	}
}
