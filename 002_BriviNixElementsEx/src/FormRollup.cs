/*
 * Adds two designer-visible properties, RolledUp and RollupEnabled, to any Form, and can collapse
 * a form to its title bar. FormRollup keeps one RollupData per form in a hashtable, created the
 * first time either property is set. RollupData.Register then hooks the form's Closed and Resize
 * events, installs a thread mouse hook, appends a Roll Up item to the system menu and adds itself
 * as an application message filter. A caption double-click seen by the hook, the menu command seen
 * by the filter, or a property set all end in RollUp or RollDown. These resize the form, retitle
 * the menu item and raise the host's matching event, and closing the form undoes the registration.
 */
using System;
using System.Drawing;
using System.Collections;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using System.ComponentModel;
using System.ComponentModel.Design;

namespace BriviNix.ElementsEx
{
	[
		ToolboxItem(true),
		ToolboxBitmap(typeof(Bitmaps.Utilities),"FormRollup.bmp"),
		ProvideProperty("RolledUp",typeof(Form)),
		ProvideProperty("RollupEnabled",typeof(Form))
	]
	public class FormRollup : ExBaseComponent, IExtenderProvider
	{
		/// <summary>
		/// Maps each extended control to its RollupData. Entries are added by the setters and never
		/// removed in this class, so a closed form stays a key after Deregister.
		/// </summary>
		private Hashtable formRollups = new Hashtable();
		public FormRollup() : base()
		{
		}
		public FormRollup(IContainer container) 
		{
			// Adding to the container lets the container dispose this component together with the
			// form that owns it.
			container.Add(this);
		}
		#region Events
		[field: NonSerialized()]			
		public event EventHandler RollUp; 		
		[field: NonSerialized()]			
		public event EventHandler RollDown; 
		/// <summary>
		/// Calls each subscribed handler in turn, with this component as sender and one shared
		/// EventArgs. RollupData.RollUp calls it after the form has shrunk.
		/// </summary>
		public void OnRollUp()
		{
			if (RollUp!=null)
			{
				EventArgs e = new EventArgs();
				foreach(EventHandler eventHandler in RollUp.GetInvocationList()) 
					eventHandler(this, e);
			}
		}
		/// <summary>
		/// Counterpart of OnRollUp, raised by RollupData.RollDown once the height or maximized
		/// state is back.
		/// </summary>
		public void OnRollDown()
		{
			if (RollDown!=null)
			{
				EventArgs e = new EventArgs();
				foreach(EventHandler eventHandler in RollDown.GetInvocationList()) 
					eventHandler(this, e);
			}
		}
		#endregion
		#region RolledUp/RollupData
		public bool CanExtend(object extendee)
		{
			// Only forms get the RolledUp and RollupEnabled properties in the property grid.
			return (extendee is Form);
		}
		[Description("Rolls the form up and down."),Category("Roll Up")]
		public bool GetRolledUp(Control extendee)
		{
			// A form never set through this component has no entry, so it reports not rolled up.
			RollupData data = (RollupData)formRollups[extendee];
			if (data==null) return false;
			return data.RolledUp;
		}
		[Description("Rolls the form up and down."),Category("Roll Up")]
		public void SetRolledUp(Control extendee,bool value)
		{
			// Controls that are not forms are ignored without error.
			if (extendee is Form)
			{
				Form form = (Form) extendee;
				RollupData data = (RollupData)formRollups[extendee];		
				if (data==null)
				{
					// First use registers the form. Its current height becomes the height RollDown
					// restores, and the hook and menu item are installed before any rolling
					// happens.
					data = new RollupData(this);
					data.OldFormHeight  = form.Height;
					data.RolledUp = false;		
					data.ConnectedForm = form;
					data.Enabled = true;
					data.Register();
					formRollups[(Control)extendee] = data;
				}
				// Requests that match the current state, or that arrive while rollup is disabled,
				// change nothing; RollUp and RollDown check the same conditions again.
				if (value && !data.RolledUp && data.Enabled)
				{
					data.RollUp();
					formRollups[(Control)extendee] = data;;
				}
				else if (!value && data.RolledUp && data.Enabled)
				{
					data.RollDown();
					formRollups[(Control)extendee] = data;;
				}
			}
		}

		[Description("Determines if the form can be rolled up."),Category("Roll Up")]
		public bool GetRollupEnabled(Control extendee)
		{
			RollupData data = (RollupData)formRollups[extendee];
			// Without an entry the form counts as enabled, which matches the default a new
			// RollupData gets.
			if (data==null) return true;
			return data.Enabled;
		}
		[Description("Determines if the form can be rolled up."),Category("Roll Up")]
		public void SetRollupEnabled(Control extendee,bool value)
		{
			if (extendee is Form)
			{
				Form form = (Form) extendee;
				RollupData data = (RollupData)formRollups[extendee];		
				if (data==null)
				{
					// Creates and registers state exactly as SetRolledUp does, so disabling a form
					// still installs the hook and the menu item, which then shows grayed.
					data = new RollupData(this);
					data.OldFormHeight  = form.Height;
					data.RolledUp = false;		
					data.ConnectedForm = form;
					data.Enabled = true;
					data.Register();
					formRollups[(Control)extendee] = data;
				}
				// Goes through the Enabled setter, which also grays or re-enables the system menu
				// item.
				data.Enabled = value;
				formRollups[(Control)extendee] = data;;
			}
		}
	
		/// <summary>
		/// Per-form rollup state and the Win32 calls behind it: a WH_MOUSE hook for caption
		/// double-clicks and a message filter for the system menu command.
		/// </summary>
		public class RollupData : IMessageFilter
		{
			protected const int MF_SEPARATOR = 0x00000800;
			protected const int MF_STRING = 0x00000000;

			protected const int MF_BYCOMMAND = 0x00000000;

			protected const int MF_ENABLED = 0x00000000;
			protected const int MF_GRAYED = 0x00000001;

			/// <summary>
			/// Command id of the added menu item. Its low four bits are zero, so it survives the
			/// 0xFFF0 mask in PreFilterMessage.
			/// </summary>
			protected const int IDM_ROLLUP = 0x00001000; 
			protected const int IDM_ROLLUPSEP = 0x00001010;
		
			private FormRollup Host;
			private Form _connectedForm;
			private bool _rolledUp;
			private bool _enabled = true;
			private int _oldFormHeight;
			private bool _registered;
			private EventHandler formClosedHandler;
			private EventHandler formResizeHandler;
			/// <summary>
			/// Set while RollUp or RollDown change the form, so FormResize ignores the resizes they
			/// cause.
			/// </summary>
			private bool inRollUp = false;
	
			public RollupData(FormRollup host)
			{
				Host = host;
			}

			[DllImport("kernel32", EntryPoint="GetCurrentThreadId")]
			public static extern           int GetCurrentThreadId();

			[DllImport("user32", EntryPoint="SetWindowsHookEx", CharSet=CharSet.Auto, CallingConvention=CallingConvention.StdCall)]
			public static extern  int SetWindowsHookEx(
				int idHook,
				HookProcDelegate lpfn,
				int hmod,
				int dwThreadId);
			public delegate  int HookProcDelegate(int nCode, int wParam, int lParam);
    
			[DllImport("user32", EntryPoint="UnhookWindowsHookEx", CharSet=CharSet.Auto, CallingConvention=CallingConvention.StdCall)]
			public static extern  bool UnhookWindowsHookEx(int hhk);
    
			[DllImport("user32", EntryPoint="CallNextHookEx", 
				 CallingConvention=CallingConvention.StdCall)]
			public static extern  int CallNextHookEx(
				int hhk,
				int nCode,
				int wParam,
				int lParam);
			[DllImport("user32")]
			public static extern int GetSystemMenu(
				int hWnd,
				bool bRevert);

			public enum WindowsMessage
			{
				WM_SIZE = 0x0005,
				WM_NCLBUTTONDBLCLK = 0x00a3,
				WM_SYSCOMMAND = 0x0112,
			}
			[DllImport("user32.dll")] protected static extern
				bool AppendMenu(  int hMenu, int wFlags,int wIDNewItem, string lpNewItem);
			[DllImport("user32.dll")] protected static extern
				bool ModifyMenu(  int hMenu, int uPosition,  int UFlags, int uIDNewItem,string lpNewItem);
			[DllImport("user32.dll")] protected static extern
				bool DeleteMenu(int hMenu, int uPosition, int uFlags);

			public Form ConnectedForm
			{
				get {return _connectedForm;}
				set {_connectedForm = value;}
			}
			public bool RolledUp
			{
				// Setting goes through RollUp or RollDown, so their null, enabled and
				// already-in-state checks apply, and the value may stay as it was.
				set 
				{
					if (value)
						RollUp();
					else
						RollDown();
				}
				get
				{
					return _rolledUp;
				}
			}
			public bool Enabled
			{
				set 
				{
					_enabled = value;
					// Refreshes the item's grayed flag; the text passed keeps the label the item
					// already shows.
					ChangeSystemMenuItemText(RolledUp?"Roll Down":"Roll Up");
				}
				get
				{
					return _enabled;
				}
			}
			public int OldFormHeight
			{
				set
				{
					_oldFormHeight = value;
				}
				get
				{
					return _oldFormHeight;
				}
			}
			private int mouseHookID;
			/// <summary>
			/// Kept in a field so the delegate handed to native code stays reachable while the hook
			/// is installed.
			/// </summary>
			private HookProcDelegate hookMouseProcHandler;
			/// <summary>
			/// Managed view of the structure the mouse hook receives through lParam.
			/// Marshal.PtrToStructure reads it field by field: point, window handle, hit-test code
			/// and extra info.
			/// </summary>
			public struct MouseHookStruct
			{
				public enum MousePositionCode
				{
					HTERROR		= -2,
					HTTRANSPARENT	= -1,
					HTNOWHERE		= 0,
					HTCLIENT		= 1,
					HTCAPTION		= 2,
					HTSYSMENU		= 3,
					HTGROWBOX		= 4,
					HTMENU		= 5,
					HTHSCROLL		= 6,
					HTVSCROLL		= 7,
					HTMINBUTTON	= 8,
					HTMAXBUTTON	= 9,
					HTLEFT		= 10,
					HTRIGHT		= 11,
					HTTOP		= 12,
					HTTOPLEFT		= 13,
					HTTOPRIGHT	= 14,
					HTBOTTOM		= 15,
					HTBOTTOMLEFT	= 16,
					HTBOTTOMRIGHT	= 17,
					HTBORDER		= 18,
					HTOBJECT		= 19,
					HTCLOSE		= 20,
					HTHELP		= 21
				}
				private int _X;
				public int X
				{
					get {return _X;}
					set {_X=value;}
				}
				private int _Y;
				public int Y
				{
					get {return _Y;}
					set {_Y=value;}
				}
				private int _Hwnd;
				public int Hwnd
				{
					get {return _Hwnd;}
					set {_Hwnd=value;}
				}
				private short _HitTestCode;
				public MousePositionCode HitTestCode
				{
					get {return (MousePositionCode)_HitTestCode;}
					set {_HitTestCode=(short)value;}
				}
				private IntPtr _ExtraInfo;
				public IntPtr ExtraInfo
				{
					get {return _ExtraInfo;}
				}
			}
			private bool hooked = false;
			protected void RegisterHook()
			{
				hookMouseProcHandler = new HookProcDelegate(InterceptMouseProc);
				// A thread hook with no module handle sees mouse messages for every window of this
				// UI thread, which is why InterceptMouseProc checks the window.
				mouseHookID = SetWindowsHookEx( 7/*WH_MOUSE*/, 
					hookMouseProcHandler, 0, GetCurrentThreadId());
				hooked = true;
			}
			protected void DeregisterHook()
			{
				if (!hooked) return;
				if (hookMouseProcHandler!=null)
				{
					UnhookWindowsHookEx(mouseHookID);
				}
				hooked = false;
			}
			private FormWindowState formState;
			public int InterceptMouseProc (
				int nCode,
				int wParam,
				int lParam)
			{
				// Passes the message on unless this form is set up, enabled and registered, and
				// the hook data pointer is present.
				if (_connectedForm==null || !_enabled || !_registered || lParam==0) 
					return CallNextHookEx (mouseHookID, nCode, wParam, lParam);
				if (!_connectedForm.IsHandleCreated) 
					return CallNextHookEx (mouseHookID, nCode, wParam, lParam);
 
				IntPtr mouseMsg = new IntPtr(lParam);
				MouseHookStruct mouseHook = (MouseHookStruct) 
					Marshal.PtrToStructure(mouseMsg, typeof (MouseHookStruct));
				// Only messages for this form's own window are handled; each other form's
				// RollupData hook handles that form's messages.
				if (_connectedForm.Handle.ToInt32()!=mouseHook.Hwnd)		
					return CallNextHookEx (mouseHookID, nCode, wParam, lParam);
				// A left double-click on the caption toggles the rollup. Returning 1 without
				// calling the next hook keeps the message from the window, so the default
				// maximize-or-restore on double-click does not run.
				if (wParam == (int) WindowsMessage.WM_NCLBUTTONDBLCLK &&
					mouseHook.HitTestCode == MouseHookStruct.MousePositionCode.HTCAPTION)
				{
					mouseHook.HitTestCode = MouseHookStruct.MousePositionCode.HTNOWHERE;
					if (RolledUp)
						RollDown();
					else
						RollUp();
					return 1;
				}
				return CallNextHookEx (mouseHookID, nCode, wParam, lParam);
			}
		
			protected void RegisterSystemMenu()
			{
				if (ConnectedForm==null) return;
				// Reading Handle creates the window handle if it does not exist yet. bRevert false
				// returns the form's own editable copy of the system menu.
				int hMenu = GetSystemMenu(ConnectedForm.Handle.ToInt32(),false);
				// Appends a separator, then the item, whose label and grayed flag follow the
				// current state.
				AppendMenu(hMenu,MF_SEPARATOR,IDM_ROLLUPSEP,String.Empty);
						
				AppendMenu(hMenu,Enabled?MF_ENABLED:MF_GRAYED,IDM_ROLLUP,RolledUp?"Roll Down":"Roll Up");
				// From here on, PreFilterMessage sees the messages of this thread.
				Application.AddMessageFilter(this);
			}
			protected void DeregisterSystemMenu()
			{
				if (ConnectedForm==null) return;
				Application.RemoveMessageFilter(this);
				int hMenu = GetSystemMenu(ConnectedForm.Handle.ToInt32(),false);
				// Both items are deleted by command id, so their position in the menu does not
				// matter.
				DeleteMenu(hMenu,IDM_ROLLUP,MF_BYCOMMAND);
				DeleteMenu(hMenu,IDM_ROLLUPSEP,MF_BYCOMMAND);
			}
			protected void ChangeSystemMenuItemText(string newText)
			{
				if (ConnectedForm==null) return;
				int hMenu = GetSystemMenu(ConnectedForm.Handle.ToInt32(),false);
				// Rewrites the item in place by its command id and reapplies the grayed flag from
				// Enabled.
				ModifyMenu(hMenu,IDM_ROLLUP,Enabled?MF_ENABLED:MF_GRAYED,IDM_ROLLUP,newText);
			}
			public void Register()
			{
				if (_connectedForm==null || _registered) return;
				// Records the window state and height to return to. Registration runs once and is
				// guarded by _registered.
				formState = _connectedForm.WindowState;
				OldFormHeight = _connectedForm.Height;
				formClosedHandler = new EventHandler(FormClosed);
				_connectedForm.Closed+=formClosedHandler;
				formResizeHandler = new EventHandler(FormResize);
				_connectedForm.Resize+=formResizeHandler;
				// The events are wired first, then the hook and the menu. _registered is set last,
				// and until then InterceptMouseProc passes every message on.
				RegisterHook();
				RegisterSystemMenu();
				_registered = true;
			}
			public void Deregister()
			{
				if (_connectedForm==null || !_registered) return;
				DeregisterHook();
				DeregisterSystemMenu();
				_connectedForm.Closed-=formClosedHandler;
				_connectedForm.Resize-=formResizeHandler;
				_registered = false;
			}
			public void RollDown()
			{
				if (_connectedForm==null || !_rolledUp || !_enabled) return;
				bool oldInRollUp = inRollUp;
				inRollUp = true;
				try
				{
					// A form that was maximized before rolling up is maximized again instead of
					// being given OldFormHeight.
					if (formState == FormWindowState.Maximized)
					{
						_connectedForm.WindowState = FormWindowState.Maximized;
					}
					else
					{
						// Restores the recorded height, for example 300 after a rollup that left
						// 30.
						_connectedForm.Height = OldFormHeight;
					}
					ChangeSystemMenuItemText("Roll Up");
					_rolledUp = false;
					if (Host!=null) Host.OnRollDown();
				}
				finally
				{
					// Putting back the previous value rather than clearing it keeps nested calls
					// correct.
					inRollUp = oldInRollUp;
				}
			}
			public void RollUp()
			{
				if (_connectedForm==null || _rolledUp || !_enabled) return;
				bool oldInRollUp = inRollUp;
				inRollUp = true;
				try
				{
					// A maximized form is switched to Normal first while keeping its maximized
					// width and top-left corner. The height change below then applies to that
					// window, and formState remembers to maximize again on RollDown.
					if (_connectedForm.WindowState == FormWindowState.Maximized)
					{
						int oldWidth = _connectedForm.Width;
						int oldTop = _connectedForm.Top;
						int oldLeft = _connectedForm.Left;
						_connectedForm.WindowState = FormWindowState.Normal;
						_connectedForm.Width = oldWidth;
						_connectedForm.Left = oldLeft;
						_connectedForm.Top = oldTop;
						formState = FormWindowState.Maximized;
					}
					// Only the title bar and borders are left visible.
					_connectedForm.Height -= _connectedForm.ClientSize.Height;
					// After the shrink, Height 300 minus a client height of 270 leaves 30. The
					// menu item then offers the reverse action, and the host event fires last.
					ChangeSystemMenuItemText("Roll Down");
					_rolledUp = true;
					if (Host!=null) Host.OnRollUp();
				}
				finally
				{
					inRollUp = oldInRollUp;
				}
			}
			protected void FormClosed (object sender, EventArgs e)
			{
				// Unhooks everything when the form closes; the hashtable entry stays in place.
				Deregister();
			}
			protected void FormResize (object sender, EventArgs e)
			{
				// Rolling up and down records the state it leaves itself.
				if (inRollUp) return;
				// Outside a rollup, this tracks the state RollDown should return to.
				if (_connectedForm.WindowState == FormWindowState.Maximized) 
				{
					formState = FormWindowState.Maximized;
				}
				else if (_connectedForm.WindowState == FormWindowState.Minimized)
				{
					formState = FormWindowState.Minimized;
				}
				else if (_connectedForm.WindowState == FormWindowState.Normal)
				{
					// A later resize in Normal state that opens the client area clears the flag.
					// RollUp's own height change leaves only the caption, even when the window
					// system reports it later (X11 does), so that change neither clears it nor
					// overwrites the state the form was rolled up from.
					if (RolledUp && _connectedForm.ClientSize.Height > 1) _rolledUp = false;
					if (!RolledUp) formState = FormWindowState.Normal;
				}
			}
			/// <summary>
			/// Returning true consumes the message so the form never processes the command; all
			/// other messages pass through.
			/// </summary>
			public bool PreFilterMessage(ref Message m) 
			{
				if (_connectedForm==null) return false;
				// Every filter of the thread sees the command, so only the one for its form acts on it.
				if (m.Msg == (int) WindowsMessage.WM_SYSCOMMAND && m.HWnd == _connectedForm.Handle)
				{
					// The system uses the low four bits of a system command's wParam, so they are
					// masked off. For example, 0x1003 & 0xFFF0 gives 0x1000, this item's id.
					if ((m.WParam.ToInt32() & 0xFFF0) == IDM_ROLLUP)
					{
						if (RolledUp)
							RollDown();
						else
							RollUp();
						return true;
					}
				}
				return false;
			}
		}
		#endregion
	}
}
