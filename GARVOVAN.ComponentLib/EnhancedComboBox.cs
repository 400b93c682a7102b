/*
 * Provides a Windows Forms combo box that completes typed text from its item list, changes how the
 * Enter and Delete keys behave, and keeps focus while the text matches no item. OnKeyDown sets the
 * shared flag m_bolDoIt, and OnTextChanged reads it to decide whether to auto-fill. Handlers
 * attached in the constructor record the selected index when the box gets focus. When editing is
 * disabled, they put that index back on dropdown and on a committed selection.
 */
using System;
using System.Drawing;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Diagnostics;
using System.ComponentModel;
using Microsoft.VisualBasic.CompilerServices;

namespace GARVOVAN.ComponentLib
{
    [ToolboxBitmap(typeof(ComboBox))]
    public class EnhancedComboBox : ComboBox, IComponentLib
    {
        public delegate void NotFoundedEventHandler(string NotFoundedText);
        public event NotFoundedEventHandler NotFounded;
        /// <summary>
        /// OnTextChanged auto-fills only while this flag is true. OnTextChanged also clears it
        /// around its own Text assignment, so the nested TextChanged that assignment raises does
        /// not fill again.
        /// </summary>
        private bool m_bolDoIt = false;

        #region Properties
        private bool m_AutoFill = true;
        [Description("Set to AutoComplete Filling option for ComboBox item(s)")]
        [Category("EnhancedComboBox Settings")]
        [DefaultValue(true)]
        public bool AutoFill
        {
            get
            {
                return m_AutoFill;
            }
            set
            {
                m_AutoFill = value;
            }
        }

        private bool m_EnterForTab = true;

        [Category("EnhancedComboBox Settings")]
        [Description("Set to set Enter key to tab key")]
        [DefaultValue(true)]
        public bool EnterForTab
        {
            get
            {
                return m_EnterForTab;
            }
            set
            {
                m_EnterForTab = value;
            }
        }

        private bool m_DisableDELKey = true;

        [Category("EnhancedComboBox Settings")]
        [Description("Disable DELETE key")]
        [DefaultValue(true)]
        public bool DisableDELKey
        {
            get
            {
                return m_DisableDELKey;
            }
            set
            {
                m_DisableDELKey = value;
            }
        }

        private bool m_EmptyStringEnable = true;
        [Description("Accept Empty String")]
        [DefaultValue(true)]
        [Category("EnhancedComboBox Settings")]
        public bool EmptyStringEnable
        {
            get
            {
                return m_EmptyStringEnable;
            }
            set
            {
                m_EmptyStringEnable = value;
            }
        }

        private bool m_DisableEdit = false;
        [Category("EnhancedComboBox Settings")]
        [Description("Disable Edit")]
        [DefaultValue(false)]
        public bool DisableEdit
        {
            get
            {
                return m_DisableEdit;
            }
            set
            {
                m_DisableEdit = value;
                // Setting false always chooses DropDown, so an earlier DropDownList style is
                // replaced rather than restored.
                if (m_DisableEdit)
                    DropDownStyle = ComboBoxStyle.Simple;
                else
                    DropDownStyle = ComboBoxStyle.DropDown;
            }
        }

        #endregion

        #region Event Bubbling
        public event IComponentLib.CurrentRowViewChangedEventHandler CurrentRowViewChanged;
        #endregion

        /// <summary>
        /// Calls the base handler directly with the caller's args, so Validating subscribers read
        /// and set Cancel on that same object.
        /// </summary>
        public void RaiseValidating(ref CancelEventArgs e)
        {
            base.OnValidating(e);
        }

        #region Auto Fill Process
        protected override void OnKeyDown(KeyEventArgs e)
        {
            // For example, with AutoFill on, Backspace clears the flag, so shortened text is not
            // completed back into the item it was cut from.
            if (m_AutoFill && (e.KeyCode == Keys.Return || e.KeyCode == Keys.Back || e.KeyCode == Keys.Delete))
                m_bolDoIt = false;
            else
                m_bolDoIt = true;

            // Only the final branch passes the key to base.OnKeyDown. A swallowed Delete and every
            // Return skip it, so KeyDown subscribers never see them.
            if (m_DisableDELKey && e.KeyCode == Keys.Delete)
                e.Handled = true;
            else if (e.KeyCode == Keys.Return)
            {
                // FindString returns -1 when no item starts with the text. Unmatched text raises
                // NotFounded with that text and keeps focus here.
                if (FindString(Text) == -1)
                {
                    var evt = NotFounded;
                    if (evt != null) evt(Text);
                    e.Handled = false;
                    Focus();
                }
                else if (m_EnterForTab == true)
                {
                    // Collapses the highlighted auto-filled tail before the Tab keystroke is sent,
                    // so focus leaves with the whole item as the text.
                    Select(0, 0);
                    e.Handled = true;
                    SendKeys.Send("{TAB}");
                }
            }
            else
            {
                e.Handled = false;
                base.OnKeyDown(e);
            }
        }

        protected override void OnTextChanged(EventArgs e)
        {
            try
            {
                if (m_AutoFill && m_bolDoIt)
                {
                    int i;
                    int intIndx;
                    int intLength;
                    // For example, with items "Apple" and "Apricot", typing "Ap" gives i = 0 and
                    // intLength = 2. Text becomes "Apple", and Select(2, 3) highlights "ple" so
                    // the next keystroke overwrites the suggestion.
                    i = FindString(Text);
                    if (i >= 0)
                    {
                        intLength = Text.Length;
                        m_bolDoIt = false;
                        if (DisplayMember == string.Empty)
                        {
                            Text = Items[i].ToString();
                            Select(intLength, Items[i].ToString().Length - intLength);
                        }
                        else
                        {
                            // With a DisplayMember set, the item is read late-bound through its
                            // "item" member indexed by that name, for example a column of a
                            // DataRowView. The selection length is the length of that value minus
                            // the typed length.
                            object objectValue = NewLateBinding.LateGet(Items[i], null, "item", new object[] { DisplayMember }, null, null, null);
                            Text = Conversions.ToString(objectValue);
                            intIndx = intLength;
                            object Expression = NewLateBinding.LateGet(NewLateBinding.LateGet(Items[i], null, "item", new object[] { DisplayMember }, null, null, null), null, "Length", new object[] { }, null, null, null);
                            Select(intIndx, Conversions.ToInteger(Operators.SubtractObject(Expression, intLength)));
                        }
                        m_bolDoIt = true;
                    }
                }
                // Runs after any fill, so TextChanged subscribers see the completed text. An
                // exception inside the try skips this call.
                base.OnTextChanged(e);
            }
            catch (Exception)
            {
                // Exceptions thrown during auto-fill are swallowed, so a failed completion leaves
                // the typed text as it is and does not propagate. Auto-fill stays on for the next
                // keystroke.
                m_bolDoIt = true;
            }
        }
        #endregion

        protected override void OnKeyPress(KeyPressEventArgs e)
        {
            // With DisableEdit set, every character is dropped. Otherwise only the Return
            // character is consumed; OnKeyDown has already acted on that key.
            if (m_DisableEdit)
                e.Handled = true;
            else if (e.KeyChar == '\r')
                e.Handled = true;
            else
                base.OnKeyPress(e);
        }

        #region Event Handler
        /// <summary>
        /// Focus is held here when the text is not empty and matches no entry. When empty strings
        /// are not accepted, blank or whitespace-only text also holds focus. Leave comes before the
        /// focus has moved, so the focus is taken back once it has.
        /// </summary>
        private void EnhancedComboBox_Leave(object sender, EventArgs e)
        {
            // Because this handler is attached to the Leave event, each BeginInvoke queues Focus
            // to run after the pending focus change, which pulls focus back.
            try
            {
                if (m_EmptyStringEnable)
                {
                    if (Text.Trim() != string.Empty)
                    {
                        if (FindString(Text) == -1)
                            BeginInvoke(new Func<bool>(Focus));
                    }
                }
                else if (Text.Trim() == string.Empty)
                    BeginInvoke(new Func<bool>(Focus));
                else if (FindString(Text) == -1)
                    BeginInvoke(new Func<bool>(Focus));
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        /// <summary>
        /// Holds SelectedIndex as it was when focus arrived, which is -1 if nothing was selected.
        /// DisableEdit mode restores it.
        /// </summary>
        public int m_intLastIndex = 0;

        private void EnhancedComboBox_GotFocus(object sender, EventArgs e)
        {
            try
            {
                m_intLastIndex = SelectedIndex;
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        private enumNumberOfDecimalPlaces m_ByteNumberOfDecimalPlaces;
        #endregion

        private void EnhancedComboBox_DropDown(object sender, EventArgs e)
        {
            try
            {
                // When editing is disabled, opening the list resets the selection to the item held
                // at focus time.
                if (m_DisableEdit)
                    SelectedIndex = m_intLastIndex;
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        private void EnhancedComboBox_SelectionChangeCommitted(object sender, EventArgs e)
        {
            try
            {
                // Undoes a user's pick from the list when editing is disabled, so the value shown
                // stays the one held at focus time.
                if (m_DisableEdit)
                    SelectedIndex = m_intLastIndex;
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        // event constructor
        public EnhancedComboBox() : base()
        {
            // The handlers are attached to the control's own events rather than through overrides.
            // The Leave handler depends on running in the Leave event.
            this.Leave += new EventHandler(EnhancedComboBox_Leave);
            this.GotFocus += new EventHandler(EnhancedComboBox_GotFocus);
            this.DropDown += new EventHandler(EnhancedComboBox_DropDown);
            this.SelectionChangeCommitted += new EventHandler(EnhancedComboBox_SelectionChangeCommitted);
        }
        /// <summary>
        /// Write-only property; the value is stored in m_ByteNumberOfDecimalPlaces.
        /// </summary>
        public enumNumberOfDecimalPlaces NumberOfDecimalPlaces
        {
            set
            {
                m_ByteNumberOfDecimalPlaces = value;
            }
        }
    }
}
