/*
 * A check box that can turn Enter into a Tab keystroke and can be made read-only; its key and
 * click handlers read the two flags that the EnterForTab and DisableEdit properties set.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using GARVOVAN.ComponentLib;
namespace GARVOVAN.ComponentLib
{
	[ToolboxBitmap(typeof(CheckBox))]
	public class EnhancedCheckBox : CheckBox, IComponentLib
	{
		
		private bool m_EnterForTab;
		private bool m_DisableEdit;
		
		private enumNumberOfDecimalPlaces m_ByteNumberOfDecimalPlaces;
		
		public EnhancedCheckBox() : base()
		{
			// By default Enter moves focus on and the box stays editable.
			m_EnterForTab = true;
			m_DisableEdit = false;
		}
		
		[method: global::System.Diagnostics.DebuggerNonUserCode()]
		public event IComponentLib.CurrentRowViewChangedEventHandler CurrentRowViewChanged;
		
		public void RaiseValidating(ref CancelEventArgs e)
		{
			base.OnValidating(e);
		}
		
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
		
		public bool DisableEdit
		{
			get
			{
				return m_DisableEdit;
			}
			
			set
			{
				m_DisableEdit = value;
			}
		}
		
		public enumNumberOfDecimalPlaces NumberOfDecimalPlaces
		{
			
			set
			{
				m_ByteNumberOfDecimalPlaces = value;
			}
		}
		
		protected override void OnKeyDown(KeyEventArgs e)
		{
			// With EnterForTab off, Return is neither handled nor passed to the base handler; all
			// other keys go to the base.
			if (e.KeyCode == Keys.Return) {
				if (m_EnterForTab) {
					e.Handled = true;
					SendKeys.Send("{TAB}");
				}
			} else {
				e.Handled = false;
				base.OnKeyDown(e);
			}
		}
		
		protected override void OnKeyPress(KeyPressEventArgs e)
		{
			if (m_DisableEdit) {
				e.Handled = true;
			} else if (e.KeyChar == '\r') {
				e.Handled = true;
			} else {
				base.OnKeyPress(e);
			}
		}
		
		protected override void OnClick(EventArgs e)
		{
			if (!m_DisableEdit) {
				// The base handler is not called, so this line alone flips the state on a click.
				Checked = !Checked;
			}
		}
	}
}
