using System;
using System.Data.SqlClient;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using GARVOVAN.ComponentLib;
using GARVOVAN.SystemManager;
using NUnit.Framework;

namespace GARVOVAN.Tests
{
	public class MessageBoxTests
	{
		/// <summary>Shows a box through show and returns its title, text, default button and icon.</summary>
		static Tuple<string, string, MessageBoxDefaultButton, Icon> Shown(Func<DialogResult> show, DialogResult answer = DialogResult.OK)
		{
			Tuple<string, string, MessageBoxDefaultButton, Icon> seen = null;
			DialogResult result = DialogResult.None;
			Ui.AnswerModal(() => result = show(),
				frm => seen = Tuple.Create(frm.Text, (string)Ui.Field(frm, "msgbox_text"), (MessageBoxDefaultButton)Ui.Field(frm, "msgbox_default"), (Icon)Ui.Field(frm, "icon_image")),
				answer);
			Assert.That(result, Is.EqualTo(answer));
			return seen;
		}

		[Test]
		public void NotificationsShowTheirTextTitleAndIcon()
		{
			var saved = Shown(() => { Notification.DataSaved(); return DialogResult.OK; });
			Assert.That(saved.Item1, Is.EqualTo("GARVOVAN"));
			Assert.That(saved.Item2, Is.EqualTo("Data has been saved."));
			Assert.That(saved.Item4, Is.SameAs(SystemIcons.Information));

			var fill = Shown(() => { Notification.FillRequired("&Customer Name "); return DialogResult.OK; });
			Assert.That(fill.Item2, Is.EqualTo("Please fill in Customer Name."));
			Assert.That(fill.Item4, Is.SameAs(SystemIcons.Warning));
		}

		[Test]
		public void ConfirmationsAskYesNoWithTheirDefaultButton()
		{
			var delete = Shown(Confirmation.Delete, DialogResult.No);
			Assert.That(delete.Item2, Is.EqualTo("Do you want to delete?"));
			Assert.That(delete.Item3, Is.EqualTo(MessageBoxDefaultButton.Button2));
			Assert.That(delete.Item4, Is.SameAs(SystemIcons.Question));

			var save = Shown(Confirmation.Save, DialogResult.Yes);
			Assert.That(save.Item2, Is.EqualTo("Do you want to save?"));
			Assert.That(save.Item3, Is.EqualTo(MessageBoxDefaultButton.Button1));

			Assert.That(Shown(() => Confirmation.Delete("Orders"), DialogResult.No).Item1, Is.EqualTo("Orders"));
		}

		[Test]
		public void ExceptionDialogMapsMessageTogglesDetailsAndSavesReport()
		{
			string strLogFolder = Path.Combine(Path.GetTempPath(), "garvovan-log-" + Guid.NewGuid().ToString("N")) + Path.DirectorySeparatorChar;
			Directory.CreateDirectory(strLogFolder);
			string strSetup = Path.Combine(Path.GetDirectoryName(typeof(Configuration).Assembly.Location), "Setup.config");
			StandIn.WriteSetupConfig(strSetup);
			new Configuration(strSetup).SetValue("appSettings", "Log Path", strLogFolder);

			DataAccess da = new DataAccess(strSetup);
			string strTable = "Dup" + Guid.NewGuid().ToString("N").Substring(0, 8);
			da.GetCommandText("CREATE TABLE " + strTable + " (ID int PRIMARY KEY)").ExecuteNonQuery();
			da.GetCommandText("INSERT INTO " + strTable + " VALUES (1)").ExecuteNonQuery();
			SqlException exDuplicate = Assert.Throws<SqlException>(() => da.GetCommandText("INSERT INTO " + strTable + " VALUES (1)").ExecuteNonQuery());
			da.CloseConnection();

			frmExceptionHandlerMsgBox frm = new frmExceptionHandlerMsgBox(exDuplicate);
			Assert.That(((Label)Ui.Field(frm, "lblExceptionMessage")).Text, Is.EqualTo("Data already exist on database."));
			Assert.That(((Label)Ui.Field(new frmExceptionHandlerMsgBox(new ApplicationException("boom")), "lblExceptionMessage")).Text, Is.EqualTo("boom"));

			frm.Show();
			Ui.Activate(frm);
			Control picDetail = frm.Controls["picDetail"];
			Control btnSave = frm.Controls["btnSaveExceptionReport"];
			int intWidth = frm.Width;
			Ui.Click(picDetail);
			Assert.That(frm.Size, Is.EqualTo(new Size(intWidth, 336)));
			Assert.That(btnSave.Visible, Is.True);
			Assert.That(frm.ClientRectangle.Contains(btnSave.Bounds), Is.True);

			string strSaid = null;
			Ui.AnswerModal(() => Ui.Click(btnSave), box => strSaid = (string)Ui.Field(box, "msgbox_text"), DialogResult.OK);
			string strLog = strLogFolder + DateTime.Now.ToString("yyMMdd") + ".log";
			StringAssert.StartsWith("Log file has been saved into " + strLog, strSaid);
			StringAssert.Contains(exDuplicate.ToString(), File.ReadAllText(strLog));
			Assert.That(frm.DialogResult, Is.EqualTo(DialogResult.OK));

			Ui.Click(picDetail);
			Assert.That(frm.Size, Is.EqualTo(new Size(intWidth, 120)));
			frm.Close();
		}
	}
}
