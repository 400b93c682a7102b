using System;
using System.Drawing;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace GARVOVAN.Tests
{
	/// <summary>Hosts controls on a shown form, types and clicks into them as a user does and answers modal boxes.</summary>
	public static class Ui
	{
		public static Form Host(params Control[] controls)
		{
			Form frm = new Form();
			foreach (Control ctl in controls)
			{
				ctl.Top = frm.Controls.Count * 30;
				frm.Controls.Add(ctl);
			}
			frm.Show();
			Activate(frm);
			return frm;
		}

		[DllImport("libX11")] static extern IntPtr XOpenDisplay(IntPtr name);
		[DllImport("libX11")] static extern IntPtr XDefaultRootWindow(IntPtr display);
		[DllImport("libX11")] static extern IntPtr XInternAtom(IntPtr display, string name, bool onlyIfExists);
		[DllImport("libX11")] static extern int XChangeProperty(IntPtr display, IntPtr window, IntPtr property, IntPtr type, int format, int mode, ref IntPtr data, int count);
		[DllImport("libX11")] static extern int XFlush(IntPtr display);
		[DllImport("libXtst.so.6")] static extern int XTestFakeMotionEvent(IntPtr display, int screen, int x, int y, IntPtr delay);
		[DllImport("libXtst.so.6")] static extern int XTestFakeButtonEvent(IntPtr display, int button, bool isPress, IntPtr delay);
		[DllImport("libXtst.so.6")] static extern int XTestFakeKeyEvent(IntPtr display, int keycode, bool isPress, IntPtr delay);
		[DllImport("libX11")] static extern int XKeysymToKeycode(IntPtr display, IntPtr keysym);
		[DllImport("libX11")] static extern IntPtr XStringToKeysym(string name);

		/// <summary>Presses and releases a key, by X keysym name, through the X server as the keyboard does; the pointer rests on ctl, whose window takes the key.</summary>
		public static void Key(Control ctl, string strKeysym)
		{
			PointAt(ctl, null);
			int keycode = XKeysymToKeycode(s_display, XStringToKeysym(strKeysym));
			// The key is handled inside a real message loop, which runs the command-key processing.
			InLoop(() =>
			{
				XTestFakeKeyEvent(s_display, keycode, true, IntPtr.Zero);
				XTestFakeKeyEvent(s_display, keycode, false, IntPtr.Zero);
				XFlush(s_display);
			}, Pump, Pump);
		}
		static IntPtr s_display;

		/// <summary>
		/// Xvfb runs no window manager, so nothing names the active window, and Mono's SendKeys
		/// sends its keys to that window: the test names it on the root window as a manager would.
		/// </summary>
		public static void Activate(Form frm)
		{
			if (s_display == IntPtr.Zero) s_display = XOpenDisplay(IntPtr.Zero);
			IntPtr window = frm.Handle;
			XChangeProperty(s_display, XDefaultRootWindow(s_display), XInternAtom(s_display, "_NET_ACTIVE_WINDOW", false), (IntPtr)33, 32, 0, ref window, 1);
			XFlush(s_display);
			Pump();
		}

		public static void Pump()
		{
			for (int i = 0; i < 5; i++)
				Application.DoEvents();
		}

		/// <summary>
		/// Types keys (SendKeys syntax) into the focused control of the active form, inside a real
		/// message loop; each string is sent once the one before has been handled, since Mono
		/// hands typed characters on after the keys that follow them.
		/// </summary>
		public static void Type(params string[] keys)
		{
			InLoop(keys.Select(k => (Action)(() => SendKeys.Send(k))).Concat(new Action[] { () => { }, () => { } }).ToArray());
		}

		/// <summary>Clicks a point of a control (its middle unless given) with the left button through the X server, as the mouse does.</summary>
		public static void Click(Control ctl, Point? ptAt = null)
		{
			PointAt(ctl, ptAt);
			XTestFakeButtonEvent(s_display, 1, true, IntPtr.Zero);
			XTestFakeButtonEvent(s_display, 1, false, IntPtr.Zero);
			XFlush(s_display);
			for (int i = 0; i < 10; i++) { System.Threading.Thread.Sleep(20); Application.DoEvents(); }
		}

		/// <summary>Moves the pointer to a point of ctl, its middle unless given.</summary>
		static void PointAt(Control ctl, Point? ptAt)
		{
			Point pt = ctl.PointToScreen(ptAt ?? new Point(ctl.Width / 2, ctl.Height / 2));
			XTestFakeMotionEvent(s_display, -1, pt.X, pt.Y, IntPtr.Zero);
		}

		public static T Raise<T>(Control ctl, string strMethod, T e) where T : EventArgs
		{
			Type type = ctl.GetType();
			MethodInfo method = null;
			while (method == null)
			{
				method = type.GetMethod(strMethod, BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public | BindingFlags.DeclaredOnly);
				type = type.BaseType;
			}
			method.Invoke(ctl, new object[] { e });
			return e;
		}

		/// <summary>
		/// Runs each step from a timer inside a real message loop (Application.DoEvents skips the
		/// dialog-key processing that moves focus on Tab), then leaves the loop; a step's exception
		/// is thrown again after it.
		/// </summary>
		public static void InLoop(params Action[] steps)
		{
			int intStep = 0;
			Exception exStep = null;
			ApplicationContext ctx = new ApplicationContext();
			Timer tmr = new Timer { Interval = 50 };
			tmr.Tick += (s, e) =>
			{
				try
				{
					if (intStep < steps.Length && exStep == null) { steps[intStep++](); return; }
				}
				catch (Exception ex) { exStep = ex; }
				tmr.Stop();
				ctx.ExitThread();
			};
			tmr.Start();
			Application.Run(ctx);
			tmr.Dispose();
			if (exStep != null) throw new TargetInvocationException(exStep);
		}

		/// <summary>Presses Enter in a control and says which control has the focus after.</summary>
		public static Control PressEnter(Control ctl)
		{
			InLoop(() => ctl.Focus(), () => SendKeys.Send("{ENTER}"), () => { }, () => { });
			return ctl.FindForm().ActiveControl;
		}

		/// <summary>Runs show (which opens a modal box), hands the box to inspect, then closes it with result.</summary>
		public static void AnswerModal(Action show, Action<Form> inspect, DialogResult result)
		{
			Form frmSeen = null;
			Timer tmr = new Timer { Interval = 100 };
			tmr.Tick += (s, e) =>
			{
				Form frm = Application.OpenForms.Cast<Form>().LastOrDefault(f => f.Modal);
				if (frm == null) return;
				tmr.Stop();
				frmSeen = frm;
				try { inspect(frm); }
				finally { frm.DialogResult = result; }
			};
			tmr.Start();
			try { show(); }
			finally { tmr.Dispose(); }
			NUnit.Framework.Assert.That(frmSeen, NUnit.Framework.Is.Not.Null, "no modal box was shown");
		}

		public static object Field(object obj, string strName)
		{
			return obj.GetType().GetField(strName, BindingFlags.Instance | BindingFlags.NonPublic).GetValue(obj);
		}
	}
}
