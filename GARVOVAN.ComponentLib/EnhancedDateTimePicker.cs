using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace GARVOVAN.ComponentLib
{
    [ToolboxBitmap(typeof(DateTimePicker))]
    [DefaultProperty("EnterForTab")]
    public class EnhancedDateTimePicker : DateTimePicker, IComponentLib
    {
        private bool m_EnterForTab;
        private bool m_DisableEdit;
        private DateTime m_dtmLast;
        private enumNumberOfDecimalPlaces m_ByteNumberOfDecimalPlaces;
        public enum enumFormatType
        {
            DefaultFormat = 0,
            Normal = 1
        }
        private enumFormatType m_FormatType;
        public EnhancedDateTimePicker()
        {
            GotFocus += EnhancedDateTimePicker_GotFocus;
            CloseUp += new EventHandler(EnhancedDateTimePicker_CloseUp);
            m_EnterForTab = true;
            m_DisableEdit = false;
            // Until focus or a close-up sets it, the value to restore is today's date.
            m_dtmLast = DateTime.Today;
        }

        public event IComponentLib.CurrentRowViewChangedEventHandler CurrentRowViewChanged;

        #region IComponentLib Members
        /// <summary>
        /// Lets other code run this control's Validating logic; a Cancel set by a handler stays in
        /// e.
        /// </summary>
        public void RaiseValidating(ref System.ComponentModel.CancelEventArgs e)
        {
           base.OnValidating(e);
        }
        #endregion
        
        public bool EnterForTab
        {
            get { return m_EnterForTab; }
            set { m_EnterForTab = value; }
        }

        public bool DisableEdit
        {
            get { return m_DisableEdit; }
            set { m_DisableEdit = value; }
        }

        public enumNumberOfDecimalPlaces NumberOfDecimalPlaces
        {
            set { m_ByteNumberOfDecimalPlaces = value; }
        }
        [
           Category("EnhancedDateTimePicker Settings"),
           DefaultValue(typeof(enumFormatType), "DefaultFormat"),
           Description("Set Format Type")
        ]
        public enumFormatType FormatType
        {
            get { return m_FormatType; }
            set
            {
                m_FormatType = value;
                

                // Choosing Normal does not change Format or CustomFormat, so a control switched
                // from DefaultFormat keeps showing dd-MMM-yyyy.
                if (m_FormatType == enumFormatType.DefaultFormat)
                {
                    this.Format = DateTimePickerFormat.Custom;
                    this.CustomFormat = "dd-MMM-yyyy";
                }
            }
        }
        /// <summary>
        /// Enter becomes a Tab so the form moves to the next field; the key still goes on to
        /// base.OnKeyDown. When EnterForTab is false, Enter is passed on unchanged. Any other key
        /// reaches base.OnKeyDown only while editing is allowed.
        /// </summary>
        protected override void OnKeyDown(KeyEventArgs e)
        {
            try {
                // HANDLE THE RETURN KEY IF THE ENTER_FOR_TAB = TRUE
                if (e.KeyCode == Keys.Return)
                {
                    if (m_EnterForTab) SendKeys.Send("{TAB}");
                }
                else
                {
                    // IF DISABLE EDIT = TRUE THEN THE KEY IS MARKED AS HANDLED
                    e.Handled = m_DisableEdit;
                }
                if (!e.Handled)
                    base.OnKeyDown(e);
            }
            catch (Exception ex) {
                throw ex;
            }
        }

        /// <summary>
        /// Handle the cancelation of the key depending on the disable edit status
        /// </summary>
        /// <param name="e"></param>
        protected override void OnKeyPress(KeyPressEventArgs e)
        {
            try {
                // Check if the edit is disabled if it's then reject changes
                if (m_DisableEdit)
                    e.Handled = true;
                if (!e.Handled)
                    base.OnKeyPress(e);
            }
            catch (Exception ex) {
                throw ex;
            }
        }
        /// <summary>
        /// Remember the current date when we got focus while editing is disabled
        /// </summary>
        private void EnhancedDateTimePicker_GotFocus(object sender, EventArgs e)
        {
            try {
                // Only the date part is stored, so a restored value always has a midnight time.
                if (m_DisableEdit)
                    m_dtmLast = Value.Date;
            }
            catch (Exception ex) {
                throw ex;
            }
        }

        /// <summary>
        /// Restore or remember the date when the drop-down closes
        /// </summary>
        private void EnhancedDateTimePicker_CloseUp(object sender, EventArgs e)
        {
            try {
                // The drop-down calendar cannot be blocked by key handling, so with editing
                // disabled the date saved on focus is put back once it closes. Otherwise the
                // chosen date is kept as the new value to restore.
                if (m_DisableEdit)
                    Value = m_dtmLast;
                else
                    m_dtmLast = Value.Date;
            }
            catch (Exception ex) {
                throw ex;
            }
        }
        protected override void OnCreateControl()
        {
            try {
                // A new control has FormatType DefaultFormat (0), so unless it is set to Normal
                // first, every control shows dates such as 05-Mar-2024.
                if (m_FormatType == enumFormatType.DefaultFormat)
                {
                    this.Format = DateTimePickerFormat.Custom;
                    this.CustomFormat = "dd-MMM-yyyy";
                }
            }
            catch (Exception ex) {
                throw ex;
            }
        }
    }
}
