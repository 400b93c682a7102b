/*
 * A MaskedTextBox subclass that adds keyboard and mouse behaviour: Enter can act as Tab, an
 * edit-disable mode swallows typing and Delete, gaining focus selects all text and records it in
 * m_strLast, and hovering shows a tooltip. The constructor wires the mouse, focus and click
 * handlers and sets the flags that OnKeyPress and OnKeyDown read. The flags are reachable through
 * the get_/set_ methods and through the IComponentLib explicit properties, which forward to them.
 * Each handler passes on any exception it catches.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace GARVOVAN.ComponentLib
{
    [DefaultEvent("Validating"), ToolboxBitmap(typeof(MaskedTextBox))]
    public class EnhancedMaskedTextBox : global::System.Windows.Forms.MaskedTextBox, IComponentLib
    {
        bool m_bolDecimalSeparator;
        Color m_Color;
        /// <summary>
        /// Holds the BackColor the control had when it was constructed.
        /// </summary>
        Color m_Def_Color;

        // local variable(s) to hold property value(s)
        bool m_EnterForTab;
        bool m_DisableEdit;

        /// <summary>
        /// Only the constructor and the first click set this, and the click sets it true, so the
        /// click selection toggle runs on the first click only.
        /// </summary>
        bool m_bolSelectAll;
        enumNumberOfDecimalPlaces m_ByteNumberOfDecimalPlaces;
        string m_strToolTipText;
        ToolTip tltMultiMaskedTextBox;

        /// <summary>
        /// Holds the text as it was when the control last gained focus.
        /// </summary>
        public string m_strLast;

        public event IComponentLib.CurrentRowViewChangedEventHandler CurrentRowViewChanged;

        public EnhancedMaskedTextBox() : base()
        {
            this.MouseEnter += new EventHandler(EnhancedMaskedTextBox_MouseEnter);
            this.MouseLeave += new EventHandler(EnhancedMaskedTextBox_MouseLeave);
            this.GotFocus += new EventHandler(EnhancedMaskedTextBox_GotFocus);
            this.Click += new EventHandler(EnhancedMaskedTextBox_Click);

            m_bolDecimalSeparator = true;
            m_EnterForTab = true;
            m_DisableEdit = false;
            m_bolSelectAll = false;
            m_ByteNumberOfDecimalPlaces = enumNumberOfDecimalPlaces.TwoDecimalPlaces;
            m_strToolTipText = string.Empty;
            m_Def_Color = this.BackColor;
            // The tooltip shows half a second after hover and hides itself after five seconds.
            tltMultiMaskedTextBox = new ToolTip();
            tltMultiMaskedTextBox.Active = true;
            tltMultiMaskedTextBox.AutomaticDelay = 500;
            tltMultiMaskedTextBox.AutoPopDelay = 5000; // Automatically hide ToolTip after 5 seconds
            tltMultiMaskedTextBox.InitialDelay = 500;
            tltMultiMaskedTextBox.ReshowDelay = 100;
            tltMultiMaskedTextBox.ShowAlways = false;
        }

        public bool get_EnterForTab() => m_EnterForTab;

        public void set_EnterForTab(bool Value) => m_EnterForTab = Value;

        public bool get_DisableEdit() => m_DisableEdit;

        /// <summary>
        /// Edit-disable mode can only be switched on while ReadOnly is false: with ReadOnly true,
        /// passing true stores false.
        /// </summary>
        public void set_DisableEdit(bool Value) => m_DisableEdit = !ReadOnly & Value;

        /// <summary>
        /// The explicit interface members forward to the get_/set_ methods, so both routes share
        /// the same fields.
        /// </summary>
        bool IComponentLib.EnterForTab { get => get_EnterForTab(); set => set_EnterForTab(value); }

        bool IComponentLib.DisableEdit { get => get_DisableEdit(); set => set_DisableEdit(value); }

        [Category("EnhancedMaskedTextBox Settings"), Description("Get/Set Negative Value Color")]
        public Color NegativeColor
        {
            get
            {
                return m_Color;
            }

            set
            {
                m_Color = value;
            }
        }

        /// <summary>
        /// Stores the choice, which defaults to TwoDecimalPlaces.
        /// </summary>
        public void set_NumberOfDecimalPlaces(enumNumberOfDecimalPlaces Value) => m_ByteNumberOfDecimalPlaces = Value;

        [DefaultValue(""), Category("EnhancedMaskedTextBox Settings"), Description("Set Text for ToolTip")]
        public string ToolTipText
        {
            get
            {
                return m_strToolTipText;
            }

            set
            {
                // Surrounding spaces are dropped before storing, and a null value throws a
                // NullReferenceException here.
                m_strToolTipText = value.Trim();
            }
        }

        /// <summary>
        /// Lets outside code run the base validation, raising the Validating event with the given
        /// arguments.
        /// </summary>
        public void RaiseValidating(ref System.ComponentModel.CancelEventArgs e) => base.OnValidating(e);

        private void EnhancedMaskedTextBox_GotFocus(object sender, EventArgs e)
        {
            try
            {
                Focus();
                // Selecting the whole text on focus lets typing replace the value at once.
                SelectionStart = 0;
                SelectionLength = Text.Length;
                m_strLast = Text;
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        private void EnhancedMaskedTextBox_Click(object sender, EventArgs e)
        {
            try
            {
                if (!m_bolSelectAll)
                {
                    // With nothing selected the click selects all; with everything selected it
                    // clears the selection; a partial selection is left as it is.
                    if (SelectionLength == 0)
                        SelectAll();
                    else if (SelectionLength == TextLength)
                        SelectionLength = 0;
                    m_bolSelectAll = true;
                }
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        private void EnhancedMaskedTextBox_MouseEnter(object sender, EventArgs e)
        {
            try
            {
                // An editable multiline box always gets a tip, the custom text if set or else a
                // hint about Ctrl+Enter; any other box gets one only when custom text is set.
                if (Multiline & !ReadOnly)
                {
                    if (!string.IsNullOrEmpty(m_strToolTipText))
                        tltMultiMaskedTextBox.SetToolTip(this, m_strToolTipText);
                    else
                    {
                        tltMultiMaskedTextBox.SetToolTip(this, "Ctrl+Enter = New Line");
                    }
                }
                else if (!string.IsNullOrEmpty(m_strToolTipText))
                    tltMultiMaskedTextBox.SetToolTip(this, m_strToolTipText);
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        private void EnhancedMaskedTextBox_MouseLeave(object sender, EventArgs e)
        {
            try
            {
                // Clearing on leave means the next MouseEnter sets the tip afresh from the current
                // settings.
                tltMultiMaskedTextBox.RemoveAll();
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        protected override void OnKeyPress(KeyPressEventArgs e)
        {
            try
            {
                // In edit-disable mode every typed character is swallowed, and keys accepted by
                // IsValidKeyForDisableEdit also move focus on with a simulated Tab.
                if (m_DisableEdit)
                {
                    e.Handled = true;
                    if (modKeysValidation.IsValidKeyForDisableEdit(e.KeyChar))
                        SendKeys.Send("{TAB}");
                }
                else if (m_EnterForTab && e.KeyChar == '\r')
                {
                    e.Handled = true;
                    SendKeys.Send("{TAB}");
                }
                if (!e.Handled)
                    base.OnKeyPress(e);
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            try
            {
                // With text selected, Ctrl+C copies it before the base control handles the key.
                if (SelectionLength > 0 && e.Control && e.KeyValue == (int)Keys.C)
                    Copy();

                // Delete raises no KeyPress, so edit-disable mode must block it here instead of in
                // OnKeyPress.
                if (m_DisableEdit && e.KeyCode == Keys.Delete)
                    e.Handled = true;
                else
                    base.OnKeyDown(e);
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }
    }
}
