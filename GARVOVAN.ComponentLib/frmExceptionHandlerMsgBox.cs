/*
 * Shows an exception as a small fixed-size dialog with a short, user-oriented message, and can
 * expand to reveal the full exception text and a button that appends that text to a dated log
 * file. The constructor fills both texts and reads the log path prefix from configuration. The
 * detail icon toggles the expanded state. Saving writes the log and closes the dialog with OK.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.IO;
using System.Data;
using GARVOVAN.SystemManager;
using System.Text;
namespace GARVOVAN.ComponentLib
{
	public class frmExceptionHandlerMsgBox : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Button btnContinue;
		private System.Windows.Forms.Button btnSaveExceptionReport;
		private System.Windows.Forms.Label lblExceptionMessage;
		private TextBox txtExceptionDetail;
		/// <summary>
		/// Path prefix for log files, read once at construction; the dated file name is appended
		/// directly to it, so any folder separator must already be part of it.
		/// </summary>
		private String strExceptionDetailPath;
		private System.Exception m_objEx;
		private System.Windows.Forms.ToolTip tltMain;
		private System.Windows.Forms.PictureBox picDetail;
		private System.Windows.Forms.PictureBox pictureBox1;
		private System.ComponentModel.IContainer components;
		/// <summary>
		/// True while the detail panel is expanded; the detail icon's click handler flips it.
		/// </summary>
		private bool m_bolDetailClicked = false;

		public frmExceptionHandlerMsgBox(System.Exception objEx)
		{
			InitializeComponent();
			this.m_objEx = objEx;
			this.lblExceptionMessage.Text = this.p_MessageHandler(objEx);
			this.txtExceptionDetail.Text = objEx.ToString();
			Configuration configuration = new Configuration();
			// Read after InitializeComponent, so the form is already built even if this lookup
			// fails.
			this.strExceptionDetailPath = configuration.GetValue("appSettings", "Log Path");
		}

		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmExceptionHandlerMsgBox));
			this.btnContinue = new System.Windows.Forms.Button();
			this.btnSaveExceptionReport = new System.Windows.Forms.Button();
			this.lblExceptionMessage = new System.Windows.Forms.Label();
			this.txtExceptionDetail = new System.Windows.Forms.TextBox();
			this.tltMain = new System.Windows.Forms.ToolTip(this.components);
			this.picDetail = new System.Windows.Forms.PictureBox();
			this.pictureBox1 = new System.Windows.Forms.PictureBox();
			((System.ComponentModel.ISupportInitialize)(this.picDetail)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).BeginInit();
			this.SuspendLayout();
			// 
			// btnContinue
			// 
			this.btnContinue.Anchor = ((AnchorStyles)(AnchorStyles.Top | AnchorStyles.Right));
			this.btnContinue.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnContinue.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnContinue.Location = new System.Drawing.Point(362, 64);
			this.btnContinue.Name = "btnContinue";
			this.btnContinue.Size = new System.Drawing.Size(101, 23);
			this.btnContinue.TabIndex = 0;
			this.btnContinue.Text = "Continue";
			this.btnContinue.Click += new System.EventHandler(this.btnContinue_Click);
			// 
			// btnSaveExceptionReport
			// 
			this.btnSaveExceptionReport.Anchor = ((AnchorStyles)(AnchorStyles.Top | AnchorStyles.Right));
			this.btnSaveExceptionReport.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.btnSaveExceptionReport.ForeColor = System.Drawing.SystemColors.ControlText;
			this.btnSaveExceptionReport.Image = ((System.Drawing.Image)(resources.GetObject("btnSaveExceptionReport.Image")));
			this.btnSaveExceptionReport.Location = new System.Drawing.Point(32, 64);
			this.btnSaveExceptionReport.Name = "btnSaveExceptionReport";
			this.btnSaveExceptionReport.Size = new System.Drawing.Size(18, 18);
			this.btnSaveExceptionReport.TabIndex = 1;
			this.btnSaveExceptionReport.Visible = false;
			this.btnSaveExceptionReport.Click += new System.EventHandler(this.btnSaveExceptionReport_Click);
			// 
			// lblExceptionMessage
			// 
			this.lblExceptionMessage.Anchor = ((AnchorStyles)(((AnchorStyles.Top | AnchorStyles.Left) 
				| AnchorStyles.Right)));
			this.lblExceptionMessage.Location = new System.Drawing.Point(110, 8);
			this.lblExceptionMessage.Name = "lblExceptionMessage";
			this.lblExceptionMessage.Size = new System.Drawing.Size(352, 50);
			this.lblExceptionMessage.TabIndex = 6;
			// 
			// txtExceptionDetail
			// 
			this.txtExceptionDetail.Anchor = ((AnchorStyles)((((AnchorStyles.Top | AnchorStyles.Bottom) 
				| AnchorStyles.Left) 
				| AnchorStyles.Right)));
			this.txtExceptionDetail.BackColor = System.Drawing.SystemColors.Control;
			this.txtExceptionDetail.Location = new System.Drawing.Point(8, 100);
			this.txtExceptionDetail.Multiline = true;
			this.txtExceptionDetail.Name = "txtExceptionDetail";
			this.txtExceptionDetail.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
			this.txtExceptionDetail.Size = new System.Drawing.Size(455, 0);
			this.txtExceptionDetail.TabIndex = 10;
			// 
			// tltMain
			// 
			this.tltMain.AutomaticDelay = 100;
			// 
			// picDetail
			// 
			this.picDetail.Image = ((System.Drawing.Image)(resources.GetObject("picDetail.Image")));
			this.picDetail.Location = new System.Drawing.Point(8, 64);
			this.picDetail.Name = "picDetail";
			this.picDetail.Size = new System.Drawing.Size(20, 20);
			this.picDetail.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
			this.picDetail.TabIndex = 11;
			this.picDetail.TabStop = false;
			this.tltMain.SetToolTip(this.picDetail, "Show technical details");
			this.picDetail.Click += new System.EventHandler(this.picDetail_Click);
			// 
			// pictureBox1
			// 
			this.pictureBox1.Image = Properties.Resources.GARVOVAN;
			this.pictureBox1.Location = new System.Drawing.Point(8, 8);
			this.pictureBox1.Name = "pictureBox1";
			this.pictureBox1.Size = new System.Drawing.Size(100, 50);
			this.pictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
			this.pictureBox1.TabIndex = 12;
			this.pictureBox1.TabStop = false;
			// 
			// frmExceptionHandlerMsgBox
			// 
			this.AcceptButton = this.btnContinue;
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.CancelButton = this.btnContinue;
			this.ClientSize = new System.Drawing.Size(476, 88);
			this.ControlBox = false;
			this.Controls.Add(this.pictureBox1);
			this.Controls.Add(this.picDetail);
			this.Controls.Add(this.txtExceptionDetail);
			this.Controls.Add(this.btnContinue);
			this.Controls.Add(this.btnSaveExceptionReport);
			this.Controls.Add(this.lblExceptionMessage);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.MaximizeBox = false;
			this.MaximumSize = new System.Drawing.Size(482, 120);
			this.MinimizeBox = false;
			this.MinimumSize = new System.Drawing.Size(482, 120);
			this.Name = "frmExceptionHandlerMsgBox";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "GARVOVAN";
			this.Resize += new System.EventHandler(this.frmExceptionHandlerMsgBox_Resize);
			((System.ComponentModel.ISupportInitialize)(this.picDetail)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion

		/// <summary>
		/// Appends the detail text to a file named prefix plus yyMMdd plus ".log". For example, on
		/// 7 March 2024 with prefix "C:\Logs\" the file is "C:\Logs\240307.log". It then tells the
		/// user where the file is and returns OK.
		/// </summary>
		public void logException(String strPath)
		{
			StreamWriter objStream;
			StringBuilder sbFilePath = new StringBuilder(strPath);
			StringBuilder sbDay = new StringBuilder(DateTime.Now.Date.Day.ToString());
			StringBuilder sbMonth = new StringBuilder(DateTime.Now.Date.Month.ToString());
			// Keeps the last two digits of the four-digit year, e.g. "2024" becomes "24".
			StringBuilder sbYear = new StringBuilder(DateTime.Now.Date.Year.ToString().Substring(2, 2));
			StringBuilder sbEntry = new StringBuilder("");
			StringBuilder sbDetail = new StringBuilder("");

			// Pads a one-digit day or month to two digits, e.g. 7 becomes "07".
			if (sbDay.Length != 2) sbDay.Insert(0, "0");
			if (sbMonth.Length != 2) sbMonth.Insert(0, "0");
			sbFilePath.Append(sbYear.ToString());
			sbFilePath.Append(sbMonth.ToString());
			sbFilePath.Append(sbDay.ToString());
			sbFilePath.Append(".log");
			// The second argument opens the file for appending, so several reports on the same day
			// accumulate in one file.
			objStream = new StreamWriter(sbFilePath.ToString(), true);

			sbEntry.Append("----------");
			sbEntry.Append(DateTime.Now.ToLocalTime().ToString());
			sbEntry.Append("----------");
			sbEntry.Append("\r\n");
			sbDetail.Append(this.txtExceptionDetail.Text);
			sbEntry.Append(sbDetail.ToString());
			sbEntry.Append("\r\n");
			objStream.WriteLine(sbEntry.ToString());
			objStream.Close();
			objStream = null;

			Notification.ShowMessage("Log file has been saved into " + sbFilePath + "\r\nPlease send this report to Dorleno.\r\nWe will treat this report as confidential and anonymous.");
			this.DialogResult = DialogResult.OK;
		}

		private string p_MessageHandler(System.Exception objEx)
		{
			string strMessage = objEx.Message;
			// Matches the exact runtime type name, so subclasses of these exception types fall
			// through to the raw message.
			if (objEx.GetType().ToString() == "System.Data.SqlClient.SqlException")
			{
				// Error 2627 is mapped to a duplicate-data message and error 11 to a
				// lost-connection message; other SQL errors keep their own text.
				if (((System.Data.SqlClient.SqlException)objEx).Number == 2627)
				{
					strMessage = "Data already exist on database.";
				}
				else if (((System.Data.SqlClient.SqlException)objEx).Number == 11)
				{
					strMessage = "Network Connection is lost. Please check your network cable or contact your ADMINISTRATOR";
				}
			}
			else if (objEx.GetType().ToString() == "System.InvalidOperationException")
			{
				if (SystemInformation.Network == false )
					strMessage = "Network cable is unplugged. Please check your network cable or contact your ADMINISTRATOR";
			}
			// Applies to every exception type, so when no network is present this message replaces
			// whatever was chosen above.
			if (SystemInformation.Network == false)
				strMessage = "Network cable is unplugged. Please check your network cable or contact your ADMINISTRATOR";

			return strMessage;
		}

		private void picDetail_Click(object sender, System.EventArgs e)
		{
			// Collapsed height is 120 and expanded height is 336; the save button is only
			// reachable while expanded.
			if (this.m_bolDetailClicked == true)
			{
				this.picDetail.BorderStyle = BorderStyle.None;
				this.m_bolDetailClicked = false;
				this.btnSaveExceptionReport.Visible = false;

				// Size, MinimumSize and MaximumSize are kept equal so the dialog stays pinned at
				// the collapsed or expanded height; the width stays as the form has scaled it.
				this.Size = new Size(this.Width, 120);
				this.MinimumSize = new Size(this.Width, 120);
				this.MaximumSize = new Size(this.Width, 120);
			}
			else
			{
				this.picDetail.BorderStyle = BorderStyle.Fixed3D;
				this.m_bolDetailClicked = true;
				this.btnSaveExceptionReport.Visible = true;

				this.Size = new Size(this.Width, 336);
				this.MinimumSize = new Size(this.Width, 336);
				this.MaximumSize = new Size(this.Width, 336);
			}
		}

		private void btnContinue_Click(object sender, System.EventArgs e)
		{
			// Enter and Escape also route here because the form's AcceptButton and CancelButton
			// both point at this button.
			this.DialogResult = DialogResult.OK;
		}

		private void btnSaveExceptionReport_Click(object sender, System.EventArgs e)
		{
			logException(this.strExceptionDetailPath);
		}

		private void frmExceptionHandlerMsgBox_Resize(object sender, System.EventArgs e)
		{
			// Keeps the form from shrinking below its collapsed size of 482 by 120.
			if (this.Size.Width < 482)
				this.Width = 482;
			if (this.Size.Height < 120)
				this.Height = 120;
		
		}
	}
	}
