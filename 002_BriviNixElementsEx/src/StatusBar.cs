/*
 * A docked status bar control lays out, paints and hit-tests a row of status panels plus an
 * optional sizing grip in its bottom-right corner. Every paint first recomputes panel positions in
 * RecalculatePanels, then draws the background and border, then the grip, and last each panel. The
 * grip must come before the panels because PaintPanel crops or hides panels against the grip
 * rectangle that PaintSizingGrip has just stored. The same stored rectangle drives the mouse
 * handlers: a press inside it captures the mouse, later moves resize the parent, and the release
 * ends the drag. Panels call back through OnPanelChanged, OnPanelButtonClicked and the Fire
 * methods, and clearing or removing panels invalidates the bar.
 */
#region Using directives

using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Imaging;
using System.Windows.Forms;
#endregion

namespace BriviNix.ElementsEx
{
	#region StatusBar, StatusPanel enums

	#region SizingGripStyle
	/// <summary>
	/// Determines appearance of the Sizing Grip.
	/// </summary>
	/// <include file='StatusBar.xml' path='docs/members[@name="SizingGripStyle"]/SizingGripStyle/*'/>
	public enum SizingGripStyle
	{
		/// <include file='StatusBar.xml' path='docs/members[@name="SizingGripStyle"]/Ridges/*'/>
		Ridges,
		/// <include file='StatusBar.xml' path='docs/members[@name="SizingGripStyle"]/Triangle/*'/>
		Triangle,
		/// <include file='StatusBar.xml' path='docs/members[@name="SizingGripStyle"]/Image/*'/>
		Image,
		/// <include file='StatusBar.xml' path='docs/members[@name="SizingGripStyle"]/OwnerDraw/*'/>
		OwnerDraw
	}
	#endregion 

	#region DateTimeFormat
	/// <summary>
	/// Determines how a DateTimeStatusPanel formats the current date and time.
	/// </summary>
	public enum DateTimeFormat
	{
		DateTime,
		FileTime,
		FileTimeUtc,
		LongDateString,
		LongTimeString,
		OADate,
		ShortDateString,
		ShortTimeString,
		UniversalTime
	}
	#endregion

	#region BackgroundImageDrawStyle
	/// <summary>
	/// Determines how a panel draws its background image.
	/// </summary>
	public enum BackgroundImageDrawStyle
	{
		Tile,
		Normal,
		Stretch
	}
	#endregion

	#endregion
	#region StatusBar 
	/// <summary>
	/// Displays a Windows status bar control on a form.
	/// </summary>
	/// <include file='StatusBar.xml' path='docs/members[@name="StatusBar"]/StatusBar/*'/>
	[ToolboxBitmap(typeof(BriviNix.ElementsEx.Bitmaps.Utilities), "StatusBar.bmp")]
	[Designer(typeof(BriviNix.ElementsEx.Design.StatusBarDesigner))]
	[ToolboxItem(true)]
	public class StatusBar: ExBaseControl
	{

		/// <summary>
		/// Panels in display order, created in the constructor with this bar as owner and not
		/// replaced afterwards.
		/// </summary>
		private StatusPanelCollection _Panels;
		/// <summary>
		/// True from a mouse press inside the grip until the next mouse release; while it is set,
		/// mouse moves resize the parent.
		/// </summary>
		private bool _MouseSizing;
		private bool _SizingGrip = true;
		/// <summary>
		/// Grip rectangle as last painted, recomputed by every PaintSizingGrip call and left empty
		/// when no grip is drawn; PaintPanel and the mouse handlers read it.
		/// </summary>
		private Rectangle _SizingGripArea = new Rectangle(0,0,0,0);
		/// <summary>
		/// Target size of the parent during a grip drag, grown by each mouse move's offset from
		/// _ClickPoint.
		/// </summary>
		private Size _ParentSize = Size.Empty;
		private Size _OriginalSize = Size.Empty;
		/// <summary>
		/// Position in the bar's client coordinates that the next drag offset is measured from.
		/// </summary>
		private Point _ClickPoint;
		private Point _MousePos = new Point(0,0);
		private BorderStyle _borderStyle = BorderStyle.None;
		private SizingGripStyle _SizingGripStyle = SizingGripStyle.Ridges;
		private Image  _SizingHandleImage = null;
	
		/// <summary>
		/// Backing delegates for the events below; the accessors only attach and detach handlers,
		/// and each delegate is invoked only when it is non-null.
		/// </summary>
		private StatusPanelOwnerEventHandler DrawSizingGripEvent;
		/// <include file='StatusBar.xml' path='docs/members[@name="DrawSizingGrip"]/DrawSizingGrip/*'/>
		[Category("Appearance"), Description("Event handler for manually painting the sizing grip area.")]
		public event StatusPanelOwnerEventHandler DrawSizingGrip
		{
			add { DrawSizingGripEvent += value; } 
			remove{ DrawSizingGripEvent -= value; } 
		} 

		private StatusPanelOwnerEventHandler DrawPanelEvent;
		/// <include file='StatusBar.xml' path='docs/members[@name="DrawPanel"]/DrawPanel/*'/>
		[Category("Appearance"), Description("Event handler for manually painting individual panels.")]
		public event StatusPanelOwnerEventHandler DrawPanel
		{
			add { DrawPanelEvent += value; } 
			remove{ DrawPanelEvent -= value; } 
		} 

		private StatusPanelOwnerEventHandler SizePanelEvent;
		/// <include file='StatusBar.xml' path='docs/members[@name="SizePanel"]/SizePanel/*'/>
		[Category("Appearance"), Description("Event for handling the contents-based sizing of owner-drawn panels.")]
		public event StatusPanelOwnerEventHandler SizePanel
		{
			add { SizePanelEvent += value; } 
			remove{ SizePanelEvent -= value; } 
		} 

		private StatusPanelButtonClickEventHandler PanelButtonClickEvent;
		/// <include file='StatusBar.xml' path='docs/members[@name="PanelButtonClick"]/PanelButtonClick/*'/>
		[Category("Action"), Description("Event handler for the OnClick event of the ButtonPanels.")]
		public event StatusPanelButtonClickEventHandler PanelButtonClick
		{
			add { PanelButtonClickEvent += value; } 
			remove{ PanelButtonClickEvent -= value; } 
		} 
		
		/// <include file='StatusBar.xml' path='docs/members[@name="f"]/f[@name="StatusBar.ctor"]/*'/>
		public StatusBar()
			: base()
		{
			_Panels     = new StatusPanelCollection(this);
			// Clearing and removing panels repaint the bar through the handlers at the end of the
			// class; adds are not hooked here.
			_Panels.OnClearing +=new EventHandler(this.OnClearingPanels);
			_Panels.OnCleared +=new EventHandler(this.OnClearedPanels);
			_Panels.OnRemoving +=new CollectionChangeEventHandler(this.OnRemovingPanel);
			_Panels.OnRemoved +=new CollectionChangeEventHandler(this.OnRemovedPanel);
			// ResizeRedraw repaints the whole control on resize, which matters because panel
			// widths and the grip position both depend on Width.
			this.SetStyle(ControlStyles.ResizeRedraw,true);
			// The default height of 25 gives panels a height of 21 and a grip height of 23 once
			// RecalculatePanels and PaintSizingGrip run.
			this.Height = 25;
			this.Dock = DockStyle.Bottom;
			this.BringToFront();
		}

		/// <include file='StatusBar.xml' path='docs/members[@name="f"]/f[@name="StatusBar.~"]/*'/>
		~StatusBar()
		{
			_Panels.Clear();
		}


		/// <summary>
		/// Unlike Rectangle.Contains, this treats the right and bottom edges as inside: for a grip
		/// at X 282 with width 17, a point at X 299 is a hit.
		/// </summary>
		protected bool PointInRectangle(Point pt, Rectangle rect)
		{
			return (pt.X >= rect.Left && pt.X <= rect.Right && 
					pt.Y >= rect.Top && pt.Y <= rect.Bottom );
		}
	
		#region Object Overrides

		/// <include file='StatusBar.xml' path='docs/members[@name="f"]/f[@name="StatusBar.OnPaint"]/*'/>
		protected override void OnPaint(PaintEventArgs e)
		{	
			this.BringToFront();
			// Layout is brought up to date here before anything is drawn, so panel Left, Top,
			// Width and Height match the current size.
			RecalculatePanels();
			Rectangle r = new Rectangle(0,0,Width - 1,Height - 1);
			// With a background image the fill is skipped, leaving what was painted beneath
			// visible.
			if (BackgroundImage == null)
			{
				using (SolidBrush brush = new SolidBrush(BackColor))
					e.Graphics.FillRectangle(brush,r);
			}
			// r spans Width-1 by Height-1 so that the right and bottom border lines fall inside
			// the control; DrawBorder receives r by reference.
			CanvasUtilities.DrawBorder(e.Graphics,ref r,_borderStyle);
			
			PaintSizingGrip(e.Graphics);
			
			// Paint Panels
			foreach(BaseStatusPanel StatusPanel in _Panels)
				this.PaintPanel(StatusPanel,e.Graphics);
		}

		private void PaintSizingGrip(Graphics g)
		{
			// Reset first, so that a missing or non-sizable form, or SizingGrip off, leaves the
			// area empty and PaintPanel skips its grip cropping.
			_SizingGripArea = Rectangle.Empty;
			Form ParentForm = FindImmediateForm();
			// If the parent is a form, and it's border style can be sized
			if(ParentForm != null && _SizingGrip)
				if(ParentForm.FormBorderStyle == FormBorderStyle.Sizable ||
					ParentForm.FormBorderStyle == FormBorderStyle.SizableToolWindow)
				{
					// Paint the sizing grip
					// This grip is assumed to be 16x16 pixles, and will be painted on the
					// bottom-right corner of the control.
					_SizingGripArea.X = Width - 18;
					// The area is 17 pixels wide, ends one pixel short of the right edge, and
					// spans the full height less one pixel top and bottom: for Width 300 and
					// Height 25 it is X 282, Y 1, 17 by 23.
					_SizingGripArea.Y = 1;
					_SizingGripArea.Width = 17;
					_SizingGripArea.Height = Height - 2;

					// For Ridge and Groove borders the area shrinks by one pixel on each side: the
					// example becomes X 283, Y 2, 15 by 21.
					if(_borderStyle == BorderStyle.Ridge || _borderStyle == BorderStyle.Groove)
					{
						_SizingGripArea.X += 1;
						_SizingGripArea.Y += 1;
						_SizingGripArea.Width -= 2;
						_SizingGripArea.Height -= 2;
					}

					// The grip background is refilled with BackColor even when a background image
					// is set.
					using (SolidBrush brush = new SolidBrush(BackColor))
						g.FillRectangle(brush,_SizingGripArea);
					switch(this.SizingGripStyle)
					{
						default:
							break;

						// Eleven diagonal strokes run from the right edge to the bottom edge at
						// offsets 6 to 16, grouped as dark, dark, light, with a Control-coloured
						// stroke between groups.
						case SizingGripStyle.Ridges:
							g.DrawLine(SystemPens.ControlDark,_SizingGripArea.Right - 2, _SizingGripArea.Bottom - 6,_SizingGripArea.Right - 6 , _SizingGripArea.Bottom - 2);
							g.DrawLine(SystemPens.ControlDark,_SizingGripArea.Right - 2, _SizingGripArea.Bottom - 7,_SizingGripArea.Right - 7 , _SizingGripArea.Bottom - 2);
							g.DrawLine(SystemPens.ControlLightLight,_SizingGripArea.Right - 2, _SizingGripArea.Bottom - 8,_SizingGripArea.Right - 8 , _SizingGripArea.Bottom - 2);

							g.DrawLine(SystemPens.Control,_SizingGripArea.Right - 2, _SizingGripArea.Bottom - 9,_SizingGripArea.Right - 9 , _SizingGripArea.Bottom - 2);

							g.DrawLine(SystemPens.ControlDark,_SizingGripArea.Right - 2, _SizingGripArea.Bottom - 10,_SizingGripArea.Right - 10 , _SizingGripArea.Bottom - 2);
							g.DrawLine(SystemPens.ControlDark,_SizingGripArea.Right - 2, _SizingGripArea.Bottom - 11,_SizingGripArea.Right - 11 , _SizingGripArea.Bottom - 2);
							g.DrawLine(SystemPens.ControlLightLight,_SizingGripArea.Right - 2, _SizingGripArea.Bottom - 12,_SizingGripArea.Right - 12 , _SizingGripArea.Bottom - 2);

							g.DrawLine(SystemPens.Control,_SizingGripArea.Right - 2, _SizingGripArea.Bottom - 13,_SizingGripArea.Right - 13 , _SizingGripArea.Bottom - 2);

							g.DrawLine(SystemPens.ControlDark,_SizingGripArea.Right - 2, _SizingGripArea.Bottom - 14,_SizingGripArea.Right - 14 , _SizingGripArea.Bottom - 2);
							g.DrawLine(SystemPens.ControlDark,_SizingGripArea.Right - 2, _SizingGripArea.Bottom - 15,_SizingGripArea.Right - 15 , _SizingGripArea.Bottom - 2);
							g.DrawLine(SystemPens.ControlLightLight,_SizingGripArea.Right - 2, _SizingGripArea.Bottom - 16,_SizingGripArea.Right - 16 , _SizingGripArea.Bottom - 2);
							break;

						case SizingGripStyle.Triangle:
							// Six points trace a right triangle along the right and bottom edges,
							// with each of its three corners cut by one pixel.
							Point[] Corners = new Point[6];
							Corners[0] = new Point(_SizingGripArea.Right - 2, _SizingGripArea.Bottom - 3);
							Corners[1] = new Point(_SizingGripArea.Right - 3, _SizingGripArea.Bottom - 2);
							Corners[2] = new Point(_SizingGripArea.Right - 11, _SizingGripArea.Bottom - 2);
							Corners[3] = new Point(_SizingGripArea.Right - 12, _SizingGripArea.Bottom - 3);
							Corners[4] = new Point(_SizingGripArea.Right - 3, _SizingGripArea.Bottom - 12);
							Corners[5] = new Point(_SizingGripArea.Right - 2, _SizingGripArea.Bottom - 11);
							g.DrawPolygon(SystemPens.ControlDarkDark,Corners);
							break;
						case SizingGripStyle.Image:
							if(_SizingHandleImage != null)
							{
								ImageAttributes ImageAttrs = new ImageAttributes();
								// The colour of the bottom-left pixel is keyed out as transparent,
								// so the image supplies its own mask colour.
								Color MaskColor = (_SizingHandleImage as Bitmap).GetPixel(0,_SizingHandleImage.Height-1);
								ImageAttrs.SetColorKey(MaskColor,MaskColor);
								int ty,tx;
								// The image is drawn as a square the size of its own height, one
								// pixel in from the grip's bottom-right corner; its width is not
								// used.
								ty = _SizingGripArea.Top + _SizingGripArea.Height - _SizingHandleImage.Height - 1;
								tx = _SizingGripArea.X + _SizingGripArea.Width - _SizingHandleImage.Height - 1;
								Rectangle dest = new Rectangle(tx,ty,_SizingHandleImage.Height,_SizingHandleImage.Height);
								g.DrawImage(_SizingHandleImage,dest,0,0,dest.Width,dest.Height,GraphicsUnit.Pixel,ImageAttrs);
								ImageAttrs.Dispose();
							}
							break;

						case SizingGripStyle.OwnerDraw:
						{
							if (DrawSizingGripEvent != null)
							{
								StatusPanelOwnerEventArgs e;
								// The owner-draw handler receives the grip rectangle and a null
								// panel.
								e = new StatusPanelOwnerEventArgs(g,_SizingGripArea,null);
				
								DrawSizingGripEvent(e);
							}
							break;
						}
					}

				}
		}
	
		/// <include file='StatusBar.xml' path='docs/members[@name="f"]/f[@name="StatusBar.PaintPanel"]/*'/>
		virtual protected void PaintPanel(BaseStatusPanel panel,Graphics g)
		{
			// Panel rectangle as set by RecalculatePanels; only its width may be cut below.
			Rectangle rect = new Rectangle(panel.Left,panel.Top,panel.Width,panel.Height);

			if(_SizingGrip && !_SizingGripArea.IsEmpty)
			{
				// A panel is painted only if it starts more than 5 pixels left of the grip;
				// otherwise its objects are hidden and nothing is drawn. With the grip at 282, a
				// panel at Left 200 and Width 90 reaches 291, so it is cropped to width 82.
				if (panel.Left < _SizingGripArea.Left - 5)
				{
					panel.HideObjects(false);
					// Check if the panel is supposed to draw beneath sizing grip
					if (panel.Left + panel.Width + 1 >= _SizingGripArea.Left)
					{
						// crop to sizing grip area
						rect.Width = _SizingGripArea.Left - panel.Left;
					}
				}
				else
				{
					panel.HideObjects(true);
					return; // don't paint - it doesn't fit
				}					
			}
			else
			{
				panel.HideObjects(false);
				// Without a grip, a panel reaching within 2 pixels of the right edge is cropped:
				// at Width 300, Left 250 and Width 60 gives width 48.
				if (panel.Left + panel.Width >= this.Width - 2)
				{
					// crop to right of component
					rect.Width = Width - panel.Left - 2;
				}
			}


			// Panels that start past the right edge get no paint call.
			if(panel.Left < Width)
				panel.PaintSelf(rect,g);
		}
		#endregion
		#region StatusBar Implementation Methods

		protected virtual void RecalculatePanels()
		{
			// Reattaches the collection to this bar if its owner was changed.
			if (_Panels.Owner != this)
				_Panels.Owner = this;

			if(_Panels.Count > 0)
			{
				// Indexes of the Spring panels in collection order; only the first NumSpringPanels
				// entries are used.
				int[] SpringPanels = new int[_Panels.Count];
				int   NumSpringPanels = 0;
				// Total width taken by the non-Spring panels, each counted with a 3-pixel gap.
				int   Available = 0;
				SpringPanels.Initialize();
				
				// Go through and do the Fixed Panels first
				for(int PanelNum = 0; PanelNum < _Panels.Count ; PanelNum++)
				{
					BaseStatusPanel CurrPanel = _Panels[PanelNum];
					if (CurrPanel != null)
					{
						// Deal with Spring Panels later
						if(CurrPanel.AutoSize == StatusBarPanelAutoSize.Spring)
						{
							SpringPanels[NumSpringPanels++] = PanelNum;
						}
						else 
						{
							// Contents-based sizing, ask panel to recalc size
							if (CurrPanel.AutoSize == StatusBarPanelAutoSize.Contents)
							{
								// Contents panels size themselves before their width is counted.
								CurrPanel.SizeSelfToContents();
							}
							// Fixed size panel, 
							Available += CurrPanel.Width + 3;
						};
					}
				}
				if (NumSpringPanels > 0)
				{
					// Spring panels share what is left equally, less 4 pixels each, but never
					// below MinWidth. At Width 400 with fixed panels of 100 and 50, Available is
					// 156, so two Spring panels get 122 each and a width of 118.
					int AvailablePerPanel = (Width - Available) / NumSpringPanels;
					// When the fixed panels already exceed Width, the share clamps to 0 and each
					// Spring panel falls back to MinWidth.
					if(AvailablePerPanel < 0) AvailablePerPanel = 0;
				
					for(int i = 0;i < NumSpringPanels;i++)
					{
						BaseStatusPanel CurrPanel = _Panels[SpringPanels[i]];
						if (AvailablePerPanel - 4 > CurrPanel.MinWidth)
							CurrPanel.Width = AvailablePerPanel - 4;
						else
							CurrPanel.Width = CurrPanel.MinWidth;
					}
				}
				// Panels are packed left to right, starting one pixel further in when a border is
				// drawn, with 3 pixels between neighbours: with no border and widths 100 and 118,
				// the Lefts are 1 and 105.
				int xMargin = 0;
				if (_borderStyle != BorderStyle.None)
					xMargin = 1;

				foreach(BaseStatusPanel CurrPanel in _Panels)
				{
					CurrPanel.Left = xMargin + 1;
					// Every panel gets the bar's height less 4, starting at Top 2.
					CurrPanel.Height = Height - 4;
					CurrPanel.Top = 2;		

					xMargin = CurrPanel.Left + CurrPanel.Width + 3;
				}
			}
		}

		protected override void OnMouseMove(MouseEventArgs e)
		{		
			// The resize cursor shows over the grip unless the parent form is maximized.
			if (this.PointInRectangle(new Point(e.X,e.Y),_SizingGripArea)
				&& !ParentMaximized)
			{
				this.Cursor = Cursors.SizeNWSE;
			}
			else
			{
				this.Cursor = Cursors.Default;
			}
			if (_MouseSizing)
			{
				// the parent container is assumed to be a form
			  	_ParentSize = new Size(  _ParentSize.Width + e.X - _ClickPoint.X, _ParentSize.Height + e.Y - _ClickPoint.Y);
				this.Parent.Size = _ParentSize;
				// Update repaints the parent at once, so the form redraws during the drag instead
				// of after it.
				this.Parent.Update();
				// Only X moves to the new position and Y keeps the press position, since with the
				// bar docked at the bottom, growth in the parent's height moves the bar itself
				// down under the pointer.
				_ClickPoint = new Point(e.X, _ClickPoint.Y);
			}						
			base.OnMouseMove(e);
		}

		protected override void OnMouseDown(MouseEventArgs e)
		{
			// The press point is stored on every click; only a press inside the grip starts a
			// drag.
			_ClickPoint = new Point(e.X,e.Y);
			_MouseSizing = PointInRectangle( new Point(e.X,e.Y),_SizingGripArea);		
			if (_MouseSizing)
			{
				// Capture keeps moves arriving after the pointer leaves the bar while the parent
				// grows.
				this.Capture = true;
				// Both sizes start from the parent's current size; _ParentSize is then advanced by
				// OnMouseMove.
				_OriginalSize = this.Parent.Size;
				_ParentSize   = this.Parent.Size;
			}
			base.OnMouseDown(e);
		}

		protected override void OnMouseUp(MouseEventArgs e)
		{
			// Any release ends a drag and releases capture, whether or not a drag was in progress.
			_MouseSizing = false;
			this.Capture = false;
			base.OnMouseUp(e);
		}

	
		/// <summary>
		/// Lets panels forward owner-draw requests to DrawPanel subscribers; nothing happens when
		/// there are none.
		/// </summary>
		internal void FireOwnerDrawPanel(StatusPanelOwnerEventArgs e)
		{
			if (DrawPanelEvent != null)
				DrawPanelEvent(e);
		}	



		internal void FireOwnerSizePanel(StatusPanelOwnerEventArgs e)
		{
			if (SizePanelEvent != null)
				SizePanelEvent(e);
		}	

		private bool ParentMaximized
		{
			get
			{
				// False when the direct parent is not a Form, whatever state a form further up is
				// in.
				return ((this.Parent is Form) && ((this.Parent as Form).WindowState == FormWindowState.Maximized));

			}
		}
#endregion

		#region Properties

		/// <include file='StatusBar.xml' path='docs/members[@name="f"]/f[@name="StatusBar.Dock"]/*'/>
		[Browsable(false)]
		public override DockStyle Dock
		{
			// Overridden only so Browsable(false) hides Dock from the property browser; get and
			// set pass straight to the base.
			get
			{
				return base.Dock;
			}
			set
			{
				base.Dock = value;
			}
		}

		/// <include file='StatusBar.xml' path='docs/members[@name="SizingGrip"]/SizingGrip/*'/>
		[Category("Appearance"),DefaultValue(true),Description("Determines whether a sizing grip will be painted. Dependent on whether the parent form is sizable.")]
		public bool SizingGrip
		{
			get
			{
				return _SizingGrip;	
			}
			set
			{
				// Invalidates even when the value is unchanged; the grip area itself is recomputed
				// on the next paint.
				this._SizingGrip = value;
				this.Invalidate();
			}
		}

		/// <include file='StatusBar.xml' path='docs/members[@name="SizingGripStyle"]/SizingGripStyle/*'/>
		[Category("Appearance"),Description("Determines the style of the Sizing Grip.  Values are Ridges, Triangle, Image, or OwnerDraw.")]
		public SizingGripStyle SizingGripStyle
		{
			get
			{
				return _SizingGripStyle;
			}
			set
			{
				// Repaints only on an actual change.
				if( _SizingGripStyle != value)
				{
					_SizingGripStyle = value;
					Invalidate();
				}
			}
		}


		/// <include file='StatusBar.xml' path='docs/members[@name="Panels"]/Panels/*'/>
		[Category("Appearance"),Description("The StatusBar's Panel collection."),
			Editor(typeof(BriviNix.ElementsEx.Design.StatusPanelCollectionEditor),
				typeof(System.Drawing.Design.UITypeEditor))]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public StatusPanelCollection Panels
		{
			// The collection instance stays fixed, so designer serialization writes its contents
			// rather than replacing it.
			get{ return _Panels; }
		}

		/// <include file='StatusBar.xml' path='docs/members[@name="BorderStyle"]/BorderStyle/*'/>
		[Category("Appearance"),DefaultValue(typeof(BorderStyle),"None"),Description("Controls the appearance of the Status Bar's border.")]
		public BorderStyle BorderStyle
		{
			get
			{
				return _borderStyle;
			}
			set
			{
				if( _borderStyle != value)
				{
					_borderStyle = value;
					Invalidate();
				}
			}
		}

		/// <include file='StatusBar.xml' path='docs/members[@name="SizingGripImage"]/SizingGripImage/*'/>
		[Category("Appearance"),Description("The Image which will be used for the sizing grip. This is ignored unless SizingGripStyle is set to \'Image\'")]
		
		public Image SizingGripImage
		{
			get
			{
				return _SizingHandleImage;
			}
			set
			{
				if(_SizingHandleImage != value)
				{
					_SizingHandleImage = value;
					// A new image triggers a repaint only while the Image style is active, since
					// the other styles never draw it.
					if( this.SizingGripStyle == SizingGripStyle.Image ) Invalidate();
				}
			}

		}
		#endregion

		#region Interaction from Panels

		/// <include file='StatusBar.xml' path='docs/members[@name="f"]/f[@name="StatusBar.OnPanelChanged"]/*'/>
		[Description("This is used by the panels to notify the StatusBar of changes.  Do not call OnPanelChanged directly.")]
		public void OnPanelChanged(object sender, EventArgs e)
		{
			// A change in one panel repaints the whole bar, which reruns RecalculatePanels so that
			// size changes reflow the other panels.
			this.Invalidate();
		}

		/// <include file='StatusBar.xml' path='docs/members[@name="f"]/f[@name="StatusBar.OnPanelButtonClicked"]/*'/>
		[Description("This is used by the ButtonPanels to notify the StatusBar of click events.")]
		public void OnPanelButtonClicked(BaseStatusPanel panel, EventArgs e)
		{
			if(PanelButtonClickEvent != null)
			{
				// The event args carry the panel's position in Panels as found by IndexOf.
				StatusPanelButtonClickEventArgs args = 
					new StatusPanelButtonClickEventArgs(this._Panels.IndexOf(panel));
				PanelButtonClickEvent(panel,args);			
			}
		}
		#endregion

		#region StatusPanelCollection (or the lack thereof) Support
		/// <include file='StatusBar.xml' path='docs/members[@name="f"]/f[@name="StatusBar.OnClearingPanels"]/*'/>
		protected virtual void OnClearingPanels(object sender, EventArgs e)
		{
			// These handlers repaint, and the repaint reruns layout so the remaining panels close
			// the gaps.
			Invalidate();
		}
		/// <include file='StatusBar.xml' path='docs/members[@name="f"]/f[@name="StatusBar.OnClearedPanels"]/*'/>
		protected virtual void OnClearedPanels(object sender, EventArgs e)
		{
			Invalidate();
		}
		/// <include file='StatusBar.xml' path='docs/members[@name="f"]/f[@name="StatusBar.OnRemovingPanel"]/*'/>
		protected virtual void OnRemovingPanel(object sender, CollectionChangeEventArgs e)
		{
			Invalidate();
		}
		/// <include file='StatusBar.xml' path='docs/members[@name="f"]/f[@name="StatusBar.OnRemovedPanel"]/*'/>
		protected virtual void OnRemovedPanel(object sender, CollectionChangeEventArgs e)
		{
			Invalidate();
		}
		#endregion
	}
	#endregion
}
