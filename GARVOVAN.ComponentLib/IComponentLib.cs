using System.ComponentModel;
using System.Data;

namespace GARVOVAN.ComponentLib
{
	/// <summary>
	/// Members shared by every enhanced control and grid of the component library.
	/// </summary>
	public interface IComponentLib
	{
		event CurrentRowViewChangedEventHandler CurrentRowViewChanged;
		void RaiseValidating(ref CancelEventArgs e);
		bool DisableEdit { get; set; }
		bool EnterForTab { get; set; }

		/// <summary>Nested so that implementers name it as IComponentLib.CurrentRowViewChangedEventHandler.</summary>
		public delegate void CurrentRowViewChangedEventHandler(DataRowView currentRowView);
	}
}
