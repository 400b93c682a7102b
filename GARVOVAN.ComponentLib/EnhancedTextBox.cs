/*
 * A WinForms text box that adds typed input modes (plain, number, ID, long ID, note), numeric
 * formatting, Enter-as-Tab navigation, a no-edit mode, first-click selection and hover tooltips.
 * Setting Type resets casing, alignment, length limit and text. For Number boxes, the Text setter,
 * LostFocus and Validating turn non-numeric text into "0" and, with DecimalSeparator on, format it
 * using NumberOfDecimalPlaces as the digit count, while GotFocus turns it back into plain form for
 * editing. The constructor wires every handler, and m_strLast holds the trimmed text last assigned
 * or present on focus.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace GARVOVAN.ComponentLib
{
	[DefaultEvent("Validating"), ToolboxBitmap(typeof(System.Windows.Forms.TextBox))]
	public class EnhancedTextBox : System.Windows.Forms.TextBox, IComponentLib
	{

#region "Private Variabal"

		 bool m_bolDecimalSeparator;
		 System.Drawing.Color m_Color;
		 System.Drawing.Color m_Def_Color;
	 enumTextType m_Type;
		 bool m_EnterForTab;
		 bool m_DisableEdit;
		 bool m_bolSelectAll;
		 enumNumberOfDecimalPlaces m_ByteNumberOfDecimalPlaces;
		 string m_strToolTipText;

		 System.Windows.Forms.ToolTip tltMultiTextBox;
		/// <summary>
		/// Set by the Text setter to the trimmed value and by GotFocus to the unformatted text.
		/// </summary>
		public string m_strLast;
#endregion

#region "Sub"
		public EnhancedTextBox()
		{
			//Used to handle Numeric Only textboxes.
			KeyPress += EnhancedTextBox_KeyPress;
			//This handles copy keys that fall in to the EnhancedTextBox_KeyDown
			KeyDown += EnhancedTextBox_KeyDown;
			//This event used to set default value.
			Validating += EnhancedTextBox_Validating;
			//AutoSelect
			Click += EnhancedTextBox_Click;
			//Tooltip
			MouseEnter += EnhancedTextBox_MouseEnter;
			MouseLeave += EnhancedTextBox_MouseLeave;
			//Keyboard
			MouseDown += EnhancedTextBox_MouseDown;
			//Backcolor
			GotFocus += EnhancedTextBox_GotFocus;
			LostFocus += EnhancedTextBox_LostFocus;

			m_bolDecimalSeparator = true;
			m_EnterForTab = true;
			m_DisableEdit = false;
			m_bolSelectAll = false;
			// The enum member's integer value is cast to the digit count passed to FormatNumber.
			m_ByteNumberOfDecimalPlaces = enumNumberOfDecimalPlaces.Percentage;
			m_strToolTipText = string.Empty;
			m_Def_Color = this.BackColor;

			// The tooltip is shared by the mouse handlers below, which set and clear its text on
			// each hover.
			tltMultiTextBox = new System.Windows.Forms.ToolTip();
			tltMultiTextBox.Active = true;
			tltMultiTextBox.AutomaticDelay = 500;
			tltMultiTextBox.AutoPopDelay = 5000;
			tltMultiTextBox.InitialDelay = 500;
			tltMultiTextBox.ReshowDelay = 100;
			tltMultiTextBox.ShowAlways = false;
		}
#endregion

#region "Event Functions"

		public event IComponentLib.CurrentRowViewChangedEventHandler CurrentRowViewChanged;


		/// <summary>
		/// Raises the Validating event through the base class, so EnhancedTextBox_Validating runs
		/// and callers can force the numeric default check on demand.
		/// </summary>
		public void RaiseValidating(ref System.ComponentModel.CancelEventArgs e)
		{
			base.OnValidating(e);
		}

		#endregion


#region "Properties"

		public bool EnterForTab {
			get { return m_EnterForTab; }
			set { m_EnterForTab = value; }
		}

		[Category("EnhancedTextBox Settings"), DefaultValue(true), Description("Set Decimal Separator active or not")]
		public bool DecimalSeparator {
			get { return m_bolDecimalSeparator; }
			set { m_bolDecimalSeparator = value; }
		}

		/// <summary>
		/// While ReadOnly is true, assignments are ignored and the previous value stays.
		/// </summary>
		public bool DisableEdit {
			get { return m_DisableEdit; }
			set {
				if (!this.ReadOnly)
					m_DisableEdit = value;
			}
		}

		[Category("EnhancedTextBox Settings"), DefaultValue(""), Description("Get/Set Text for EnhancedTextBox")]
		public  override string Text {
			get { return base.Text; }
			set {
				if (Type == enumTextType.Number) {
					if (!Information.IsNumeric(value)) {
						value = "0";
					}
					if (m_bolDecimalSeparator) {
						value = Strings.FormatNumber(Conversions.ToDouble(value), (int) m_ByteNumberOfDecimalPlaces);
					}
				}
				m_strLast = value.Trim();
				base.Text = value.Trim();
			}
		}

		public enum enumTextType : int
		{
			Normal,
			Number,
			ID,
			Note,
			Long_ID
		}

	[Category("EnhancedTextBox Settings"), Description("Get/Set Negative Value Color")]
		public  System.Drawing.Color NegativeColor {
			get { return m_Color; }
			set { m_Color = value; }
		}


		[Category("EnhancedTextBox Settings"), Description("Set Validation Type"), DefaultValue(typeof(enumTextType), "Normal")]
		public enumTextType Type {
			get { return m_Type; }
			set {
				m_Type = value;
				switch (m_Type) {
					case	enumTextType.Number:
						CharacterCasing = System.Windows.Forms.CharacterCasing.Normal;
						TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
						base.Text = "0";
						MaxLength = 50;
						break;
					case enumTextType.ID:
						CharacterCasing = System.Windows.Forms.CharacterCasing.Upper;
						TextAlign = System.Windows.Forms.HorizontalAlignment.Left;
						base.Text = string.Empty;
						MaxLength = 30;
						break;
						case enumTextType.Long_ID:
							CharacterCasing = System.Windows.Forms.CharacterCasing.Upper;
							TextAlign = System.Windows.Forms.HorizontalAlignment.Left;
							base.Text = string.Empty;
							MaxLength = 50;
							break;
					case enumTextType.Note:
						CharacterCasing = System.Windows.Forms.CharacterCasing.Normal;
						TextAlign = System.Windows.Forms.HorizontalAlignment.Left;
						base.Text = string.Empty;
						MaxLength = 32767;
						break;
					case enumTextType.Normal:
						CharacterCasing = System.Windows.Forms.CharacterCasing.Normal;
						TextAlign = System.Windows.Forms.HorizontalAlignment.Left;
						base.Text = string.Empty;
						MaxLength = 255;
						break;
				}
			}
		}

		/// <summary>
		/// Write-only; the new digit count applies from the next formatting pass.
		/// </summary>
		public enumNumberOfDecimalPlaces NumberOfDecimalPlaces {
			set { m_ByteNumberOfDecimalPlaces = value; }
		}

		[Category("EnhancedTextBox Settings"), Description("Set Text for ToolTip"), DefaultValue("")]
		public string ToolTipText {
			get { return m_strToolTipText; }
			set { m_strToolTipText = value.Trim(); }
		}
		#endregion


#region "Tools"
		#region "Focus"
		/// <summary>
		/// Parses the formatted text back to a double and rewrites it in "G" form, so "1,234.50"
		/// becomes "1234.5" for editing, then selects the whole text.
		/// </summary>
		private void EnhancedTextBox_GotFocus(object sender, System.EventArgs e)
		{
			try {
				this.Focus();
				if ((m_Type == enumTextType.Number) & m_bolDecimalSeparator) {
					base.Text = Conversions.ToDouble(base.Text).ToString("G");
					SelectAll();
				}

				SelectionStart = 0;
				SelectionLength = Text.Length;

				m_strLast = base.Text;
			} catch(Exception ex) {
				throw ex;
			}
		}

		/// <summary>
		/// Reformats the number on exit and clears m_bolSelectAll, so the first click after the
		/// next focus selects again.
		/// </summary>
		private void EnhancedTextBox_LostFocus(object sender, System.EventArgs e)
		{
			try {
				if (m_Type == enumTextType.Number) {
					if (!Information.IsNumeric(base.Text))
						base.Text = "0";
					if (m_bolDecimalSeparator)
						base.Text = Strings.FormatNumber(Conversions.ToDouble(base.Text), (int) m_ByteNumberOfDecimalPlaces);
				}
				m_bolSelectAll = false;
			} catch(Exception ex) {
				throw ex;
			}
		}
		#endregion

		/// <summary>
		/// In DisableEdit mode every character is swallowed, and keys accepted by
		/// IsValidKeyForDisableEdit move focus on with a Tab. Otherwise, Number boxes drop
		/// characters that IsValidKeyForNumber rejects.
		/// </summary>
		private void EnhancedTextBox_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
		{
			try {
				if (m_DisableEdit) {
					e.Handled = true;
					if (modKeysValidation.IsValidKeyForDisableEdit(e.KeyChar)) {
						System.Windows.Forms.SendKeys.Send("{Tab}");
					}
				} else {
					if (Type == enumTextType.Number) {
						e.Handled = !modKeysValidation.IsValidKeyForNumber(e.KeyChar);
					}

					// With EnterForTab on, Enter is swallowed and sent on as Tab.
					if (m_EnterForTab && e.KeyChar == '\r') {
						e.Handled = true;
						System.Windows.Forms.SendKeys.Send("{Tab}");
					}
				}
			} catch(Exception ex) {
				throw ex;
			}
		}

		private void EnhancedTextBox_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			try {
				// Key value 67 is the C key, so Ctrl+C with a selection copies it explicitly.
				if (this.SelectionLength > 0 & e.Control == true & e.KeyValue == 67)
					this.Copy();
				// Delete never reaches KeyPress, so DisableEdit has to block it here as well.
				if (m_DisableEdit == true & e.KeyCode == System.Windows.Forms.Keys.Delete)
					e.Handled = true;
			} catch(Exception ex) {
				throw ex;
			}
		}

		private void EnhancedTextBox_Validating(object sender, System.ComponentModel.CancelEventArgs e)
		{
			try {
				// Never cancels validation; invalid numeric text is replaced with "0" through the
				// Text setter, which also formats it.
				if (Type == enumTextType.Number && ! Information.IsNumeric(this.Text.Trim())) {
					this.Text = "0";
				}
			} catch(Exception ex) {
				throw ex;
			}
		}

		/// <summary>
		/// Acts only on the first click after focus: with nothing selected it selects everything,
		/// and with everything selected it collapses the selection to the caret. Later clicks are
		/// left alone until LostFocus resets the flag.
		/// </summary>
		private void EnhancedTextBox_Click(object sender, System.EventArgs e)
		{
			try {
				if (! m_bolSelectAll) {
					if (this.SelectionLength == 0) {
						this.SelectAll();
					} else if (this.SelectionLength == this.TextLength) {
						this.SelectionLength = 0;
					}

					m_bolSelectAll = true;
				}
			} catch(Exception ex) {
				throw ex;
			}
		}
		#endregion

#region "Tools"

		private void EnhancedTextBox_MouseEnter(object sender, System.EventArgs e)
		{
			try {
				// Editable multiline boxes show a Ctrl+Enter hint unless custom text is set; other
				// boxes show a tooltip only when custom text exists.
				if (Multiline & !this.ReadOnly) {
					if (ToolTipText ==  string.Empty) {
						tltMultiTextBox.SetToolTip(this, "Ctrl+Enter = New Line");
					} else {
						tltMultiTextBox.SetToolTip(this, ToolTipText);
					}
				} else {
					if (ToolTipText != string.Empty) {
						tltMultiTextBox.SetToolTip(this, ToolTipText);
					}
				}
			} catch(Exception ex) {
				throw ex;
			}
		}

		private void EnhancedTextBox_MouseLeave(object sender, System.EventArgs e)
		{
			try {
				// Clearing on leave is why MouseEnter sets the text again on every hover.
				tltMultiTextBox.RemoveAll();
			} catch(Exception ex) {
				throw ex;
			}
		}

		private void EnhancedTextBox_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			try {
				// A left click on an editable multiline box sets the Ctrl+Enter hint even when
				// custom ToolTipText exists, replacing it until the next MouseEnter.
				if (e.Button == System.Windows.Forms.MouseButtons.Left) {
					if (Multiline & !this.ReadOnly)
						tltMultiTextBox.SetToolTip(this, "Ctrl+Enter = New Line");
				}
			} catch(Exception ex) {
				throw ex;
			}
		}
	}
#endregion
}
