using System;
using System.Drawing;
using System.Windows.Forms;
using GARVOVAN.ComponentLib;
using NUnit.Framework;

namespace GARVOVAN.Tests
{
	public class EnhancedControlsTests
	{
		Form m_frm;

		[TearDown]
		public void TearDown()
		{
			if (m_frm != null) m_frm.Close();
			m_frm = null;
		}

		[Test]
		public void MaskedTextBoxMovesOnSelectsAllAndDisablesEdit()
		{
			EnhancedMaskedTextBox txt = new EnhancedMaskedTextBox { Mask = "LLL-000", Text = "ABC123", ToolTipText = " hint " };
			TextBox txtNext = new TextBox();
			m_frm = Ui.Host(txt, txtNext);
			Assert.That(txt.ToolTipText, Is.EqualTo("hint"));
			Assert.That(Ui.PressEnter(txt), Is.SameAs(txtNext));
			txt.set_EnterForTab(false);
			Assert.That(Ui.PressEnter(txt), Is.SameAs(txt));

			Ui.InLoop(() => txt.Focus(), () => { });
			Assert.That(txt.SelectionStart, Is.EqualTo(0));
			Assert.That(txt.SelectionLength, Is.EqualTo(txt.Text.Length));

			IComponentLib lib = txt;
			lib.DisableEdit = true;
			txt.Select(0, 0);
			Ui.Type("Z");
			txt.Select(txt.TextLength, 0);
			Ui.Type("{BACKSPACE}");
			Assert.That(txt.Text, Is.EqualTo("ABC-123"));
			txt.ReadOnly = true;
			lib.DisableEdit = true;
			Assert.That(txt.get_DisableEdit(), Is.False);
		}

		/// <summary>Hosts an EnhancedComboBox listing Apple and Banana above txtNext.</summary>
		EnhancedComboBox HostFruitCombo(TextBox txtNext)
		{
			EnhancedComboBox cbo = new EnhancedComboBox();
			cbo.Items.AddRange(new object[] { "Apple", "Banana" });
			m_frm = Ui.Host(cbo, txtNext);
			return cbo;
		}

		[Test]
		public void ComboBoxAutoFillsAndReportsTextNotFound()
		{
			TextBox txtNext = new TextBox();
			EnhancedComboBox cbo = HostFruitCombo(txtNext);
			string strNotFound = null;
			cbo.NotFounded += s => strNotFound = s;

			Ui.InLoop(() => cbo.Focus(), () => { });
			Ui.Type("b", "a");
			Assert.That(cbo.Text, Is.EqualTo("Banana"));
			Assert.That(cbo.SelectionStart, Is.EqualTo(2));
			Assert.That(cbo.SelectionLength, Is.EqualTo(4));

			Ui.Type("{BACKSPACE}", "z", "{ENTER}");
			Assert.That(strNotFound, Is.EqualTo("Baz"));
			Assert.That(m_frm.ActiveControl, Is.SameAs(cbo));

			cbo.Select(0, 0);
			Ui.Key(cbo, "Delete");
			Assert.That(cbo.Text, Is.EqualTo("Baz"));
			cbo.DisableDELKey = false;
			Ui.Key(cbo, "Delete");
			Assert.That(cbo.Text, Is.EqualTo("az"));

			cbo.Text = "Apple";
			Assert.That(Ui.PressEnter(cbo), Is.SameAs(txtNext));
			cbo.EnterForTab = false;
			Assert.That(Ui.PressEnter(cbo), Is.SameAs(cbo));
		}

		[Test]
		public void ComboBoxKeepsFocusOnLeaveUntilTextIsAnItem()
		{
			TextBox txtNext = new TextBox();
			EnhancedComboBox cbo = HostFruitCombo(txtNext);

			Ui.InLoop(() => cbo.Focus(), () => { });
			Ui.Type("zz", "{TAB}");
			Assert.That(m_frm.ActiveControl, Is.SameAs(cbo));
			Ui.Type("{BACKSPACE}{BACKSPACE}", "{TAB}");
			Assert.That(m_frm.ActiveControl, Is.SameAs(txtNext));
			cbo.EmptyStringEnable = false;
			Ui.InLoop(() => cbo.Focus(), () => { });
			Ui.Type("{TAB}");
			Assert.That(m_frm.ActiveControl, Is.SameAs(cbo));
		}

		[Test]
		public void ComboBoxDisableEditPutsBackTheIndexTakenOnFocus()
		{
			EnhancedComboBox cbo = HostFruitCombo(new TextBox());
			cbo.DisableEdit = true;
			Assert.That(cbo.DropDownStyle, Is.EqualTo(ComboBoxStyle.Simple));
			cbo.SelectedIndex = 0;
			Ui.InLoop(() => m_frm.Controls[1].Focus(), () => cbo.Focus(), () => { });
			Assert.That(cbo.m_intLastIndex, Is.EqualTo(0));
			// Picking Banana in the list puts Apple back; Mono commits a pick only from the mouse.
			bool bolCommitted = false;
			cbo.SelectionChangeCommitted += (s, e) => bolCommitted = true;
			cbo.Height = 80;
			Ui.Click(cbo, new Point(10, cbo.Height - cbo.ItemHeight * 3 / 2));
			Assert.That(bolCommitted, Is.True);
			Assert.That(cbo.SelectedIndex, Is.EqualTo(0));
			Ui.Type("x");
			Assert.That(cbo.Text, Is.EqualTo("Apple"));
		}

		[Test]
		public void CheckBoxTogglesUnlessDisabledAndMovesOnWithEnter()
		{
			EnhancedCheckBox chk = new EnhancedCheckBox();
			TextBox txtNext = new TextBox();
			m_frm = Ui.Host(chk, txtNext);
			Ui.Click(chk);
			Assert.That(chk.Checked, Is.True);
			chk.DisableEdit = true;
			Ui.Click(chk);
			Ui.Type(" ");
			Assert.That(chk.Checked, Is.True);
			Assert.That(Ui.PressEnter(chk), Is.SameAs(txtNext));
		}

		[Test]
		public void DateTimePickerShowsDefaultFormatAndRestoresDateWhenEditIsDisabled()
		{
			EnhancedDateTimePicker dtp = new EnhancedDateTimePicker();
			TextBox txtNext = new TextBox();
			m_frm = Ui.Host(dtp, txtNext);
			Assert.That(dtp.Format, Is.EqualTo(DateTimePickerFormat.Custom));
			Assert.That(dtp.CustomFormat, Is.EqualTo("dd-MMM-yyyy"));

			dtp.Value = new DateTime(2024, 3, 5);
			dtp.DisableEdit = true;
			Ui.InLoop(() => dtp.Focus(), () => { });
			// Mono's picker raises no CloseUp, so the close of the calendar is raised here.
			dtp.Value = new DateTime(2025, 1, 1);
			Ui.Raise(dtp, "OnCloseUp", EventArgs.Empty);
			Assert.That(dtp.Value, Is.EqualTo(new DateTime(2024, 3, 5)));
			Ui.Type("{RIGHT}", "{UP}", "{UP}");
			Assert.That(dtp.Value, Is.EqualTo(new DateTime(2024, 3, 5)));

			dtp.DisableEdit = false;
			dtp.Value = new DateTime(2025, 1, 1);
			Ui.Raise(dtp, "OnCloseUp", EventArgs.Empty);
			Assert.That(dtp.Value, Is.EqualTo(new DateTime(2025, 1, 1)));
			Assert.That(Ui.PressEnter(dtp), Is.SameAs(txtNext));

			bool bolKeyPress = false;
			dtp.KeyPress += (s, e) => bolKeyPress = true;
			Ui.InLoop(() => dtp.Focus(), () => { });
			Ui.Type("1");
			Assert.That(bolKeyPress, Is.True);
		}
	}
}
