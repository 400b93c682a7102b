using System.Windows.Forms;
using GARVOVAN.ComponentLib;
using NUnit.Framework;

namespace GARVOVAN.Tests
{
	public class EnhancedTextBoxTests
	{
		[Test]
		public void TypeSetsCasingAlignmentAndLength()
		{
			EnhancedTextBox txt = new EnhancedTextBox();
			txt.Type = EnhancedTextBox.enumTextType.ID;
			Assert.That(txt.CharacterCasing, Is.EqualTo(CharacterCasing.Upper));
			Assert.That(txt.MaxLength, Is.EqualTo(30));
			txt.Type = EnhancedTextBox.enumTextType.Number;
			Assert.That(txt.TextAlign, Is.EqualTo(HorizontalAlignment.Right));
			Assert.That(txt.MaxLength, Is.EqualTo(50));
			Assert.That(txt.Text, Is.EqualTo("0"));
			txt.Type = EnhancedTextBox.enumTextType.Note;
			Assert.That(txt.MaxLength, Is.EqualTo(32767));
			Assert.That(txt.Text, Is.EqualTo(""));
		}

		[Test]
		public void NumberBoxFormatsShowsPlainFormWhileFocusedAndTakesOnlyNumberKeys()
		{
			EnhancedTextBox txt = new EnhancedTextBox { Type = EnhancedTextBox.enumTextType.Number };
			EnhancedTextBox txtNext = new EnhancedTextBox();
			Form frm = Ui.Host(txtNext, txt);
			try
			{
				txt.NumberOfDecimalPlaces = enumNumberOfDecimalPlaces.Three;
				txt.Text = "1234.5";
				Assert.That(txt.Text, Is.EqualTo(1234.5.ToString("N3")));
				txt.Text = "abc";
				Assert.That(txt.Text, Is.EqualTo(0.ToString("N3")));

				txt.Text = "1234.5";
				txt.Focus();
				Ui.Pump();
				Assert.That(txt.Text, Is.EqualTo(1234.5.ToString("G")));
				txt.Select(txt.TextLength, 0);
				Ui.Type("x", "7");
				Assert.That(txt.Text, Is.EqualTo(1234.57.ToString("G")));
				txtNext.Focus();
				Ui.Pump();
				Assert.That(txt.Text, Is.EqualTo(1234.57.ToString("N3")));
			}
			finally { frm.Close(); }
		}

		[Test]
		public void EnterMovesOnAndDisableEditDropsTypingAndDelete()
		{
			EnhancedTextBox txt = new EnhancedTextBox { ToolTipText = "  Customer code  " };
			EnhancedTextBox txtNext = new EnhancedTextBox();
			Form frm = Ui.Host(txt, txtNext);
			try
			{
				Assert.That(txt.ToolTipText, Is.EqualTo("Customer code"));
				Assert.That(Ui.PressEnter(txt), Is.SameAs(txtNext));

				txt.Text = "C01";
				Ui.InLoop(() => txt.Focus(), () => txt.Select(0, 0));
				Ui.Key(txt, "Delete");
				Assert.That(txt.Text, Is.EqualTo("01"));
				txt.DisableEdit = true;
				Ui.Type("a");
				Ui.Key(txt, "Delete");
				Assert.That(txt.Text, Is.EqualTo("01"));
				Assert.That(Ui.PressEnter(txt), Is.SameAs(txtNext));

				txt.DisableEdit = false;
				txt.ReadOnly = true;
				txt.DisableEdit = true;
				Assert.That(txt.DisableEdit, Is.False);
			}
			finally { frm.Close(); }
		}
	}
}
