using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;
using System.ComponentModel.Design;

namespace BriviNix.ElementsEx
{
	/// <summary>
	/// This is the main class for the Outlook Bar control.
	/// </summary>
	[DesignerAttribute(typeof(BriviNix.ElementsEx.Design.OutlookBarDesigner))]
	[ToolboxBitmap(typeof(BriviNix.ElementsEx.Bitmaps.Utilities), "OutlookBar.bmp"), 
	ToolboxItem(true)]
	public class OutlookBar : ExBaseControl
	{		
		#region Events
			
		/// <summary>
		/// Fired when an item is clicked.
		/// </summary>
		public event OutlookBarItemClickEventHandler ItemClicked;

		/// <summary>
		/// Fired when a panel is clicked.
		/// </summary>
		public event OutlookBarPanelClickEventHandler PanelClicked;
		
		/// <summary>
		/// Fired when the selected panel has changed.
		/// </summary>
		public event OutlookBarPanelChangedEventHandler PanelChanged;

		/// <summary>
		/// Fired when the selected item has changed.
		/// </summary>
		public event OutlookBarItemChangedEventHandler ItemChanged;
		#endregion
		
		#region Public Methods

		/// <summary>
		/// Adds a new panel to the OutlookBar and sets the Text of the new panel to what is passed in.
		/// </summary>
		/// <param name="text">The text for the panel.</param>
		/// <returns>An OutlookBarPanel which represents the newly added item.</returns>
		public OutlookBarPanel AddPanel(string text)
		{
			OutlookBarPanel panel = new OutlookBarPanel(); 
			panel.Text = text;
			Panels.Add(panel);
			return panel;
		}
		/// <summary>
		/// Adds a new item to the OutlookBar and positions it in the passed in OutlookBarPanel.
		/// </summary>
		/// <param name="text">The text for the item.</param>
		/// <param name="panel">The OutlookBarPanel in which to position the item.</param>
		/// <returns>An OutlookBarItem which represents the newly added item.</returns>
		public OutlookBarItem AddItem(string text, OutlookBarPanel panel)
		{
			if (panel == null)
				panel = SelectedPanel;
			if (panel != null)
			{
				OutlookBarItem item = new OutlookBarItem();
				item.Text = text;
				item.ParentPanel = panel;
				Items.Add(item);
				return item;
			}
			return null;
		}
		/// <summary>
		/// Removes the panel at the specified position.
		/// </summary>
		/// <param name="panelIndex">The index of the panel to remove.</param>
		public void RemovePanel(int panelIndex)
		{
			if (panelIndex > -1 && panelIndex < _Panels.Count)
			{
				OutlookBarPanel panel = _Panels[panelIndex];
				if (panel != null)
				{
					ArrayList children = GetPanelsChildren(panel);
					for (int i = 0; i < children.Count; i++)
					{
						OutlookBarItem item = children[i] as OutlookBarItem;
						_Items.Remove(item);
					}
					if (panel.Equals(SelectedPanel))
						SelectedPanelIndex = -1;
					_Panels.Remove(panel);
				}
			}
		}
		/// <summary>
		/// Removes the panel specified.
		/// </summary>
		/// <param name="panel">The panel to remove.</param>
		public void RemovePanel(OutlookBarPanel panel)
		{
			if (panel != null)
			{
				if (_Panels.Contains(panel))
				{
					ArrayList children = GetPanelsChildren(panel);
					for (int i = 0; i < children.Count; i++)
					{
						OutlookBarItem item = children[i] as OutlookBarItem;
						_Items.Remove(item);
					}
					if (panel.Equals(SelectedPanel))
						SelectedPanelIndex = -1;
					_Panels.Remove(panel);
				}
			}
		}
		/// <summary>
		/// Removes the item at the specified position.
		/// </summary>
		/// <param name="itemIndex">The index of the item to remove.</param>
		public void RemoveItem(int itemIndex)
		{
			if (itemIndex > -1 && itemIndex < _Items.Count)
			{
				_Items.RemoveAt(itemIndex);
				SelectedItemIndex = -1;
				Invalidate();
			}
		}
		/// <summary>
		/// Removes the item specified.
		/// </summary>
		/// <param name="item">The item to remove.</param>
		public void RemoveItem(OutlookBarItem item)
		{
			if (item != null)
			{
				if (_Items.Contains(item))
				{
					_Items.Remove(item);
					SelectedItemIndex = -1;
				}
			}
		}
				
		#endregion

		#region Public Properties
		
		/// <summary>
		/// Gets or sets the color used to draw the text for the control. Non Browsable.
		/// </summary>
		[Browsable(false)]
		public override Color ForeColor
		{
			get{ return base.ForeColor; }
			set{ base.ForeColor = value; }
		}
		/// <summary>
		/// Gets or sets the font used to draw the text for the control. Non Browsable.
		/// </summary>
		[Browsable(false)]
		public override Font Font
		{
			get{ return base.Font; }
			set{ base.Font = value; }
		}
		/// <summary>
		/// Gets the currently selected item in the currently selected panel.
		/// </summary>
		[Browsable(false)]
		public OutlookBarItem SelectedItem
		{
			get
			{ 
				if (SelectedPanel != null)
					return _Items[_SelectedItemIndex]; 
				return null;
			}
		}
		/// <summary>
		/// Gets the currently selected panel.
		/// </summary>
		[Browsable(false)]
		public OutlookBarPanel SelectedPanel
		{
			get{ return _Panels[_SelectedPanelIndex]; }
		}
		/// <summary>
		/// Gets or sets the index of the currently selected panel.
		/// </summary>
		[Category("Appearance"), Description("The index of the active panel.")]
		public int SelectedPanelIndex
		{
			get{ return _SelectedPanelIndex; }
			set
			{
				if (value != _SelectedPanelIndex && value < _Panels.Count)
				{
					_SelectedPanelIndex = value;
					_MouseOverPanelIndex = -1;
					Invalidate();
				}
			}
		}
		/// <summary>
		/// Gets or sets the index of the currently selected item.
		/// </summary>
		[Category("Appearance"), Description("The index of the currently selected itsm.")]
		public int SelectedItemIndex
		{
			get{ return _SelectedItemIndex; }
			set
			{
				if (_SelectedItemIndex != value && (value < _Items.Count &&  value > -2))
				{
					_SelectedItemIndex = value;
					_MouseOverItemIndex = -1;
					Invalidate();
				}
			}
		}
		/// <summary>
		/// Gets or sets the control's BorderStyle.
		/// </summary>
		[Category("Appearance"), Description("Determines the appearance of the border, which surrounds the control.")]
		public BorderStyle BorderStyle
		{
			get{ return _BorderStyle; }
			set
			{
				if (_BorderStyle != value)
				{
					_BorderStyle = value;
					Invalidate();
				}
			}
		}
		/// <summary>
		/// Gets or sets the font to be used when drawing the Items in the control.
		/// </summary>
		[Category("Appearance"), Description("The font used in each of the OutlookBar's items.")]
		public Font ItemFont
		{
			get
			{
				if (_ItemFont == null)
					_ItemFont = Font;
				return _ItemFont;
			}
			set
			{
				if (_ItemFont != value)
				{
					_ItemFont = value; 
					Invalidate();
				}
			}
		}
		/// <summary>
		/// Gets or sets the ForeColor to be used when drawing the Item text.
		/// </summary>
		[Category("Appearance"), Description("Determines the color of the item text."), DefaultValue(typeof(Color), "Black")]
		public Color ItemForeColor
		{
			get{ return _ItemForeColor; }
			set
			{
				if (_ItemForeColor != value)
				{
					_ItemForeColor = value;
					Invalidate();
				}
			}
		}
		/// <summary>
		/// Gets or sets the ImageList that contains the images used in the Item portion of the control.
		/// </summary>
		[Category("Appearance"), Description("Contains a reference to the ImageList which provide images for the control's Items.")]
		public ImageList ItemImages
		{
			get{ return _ItemImages; }
			set
			{
				if (_ItemImages != value)
				{
					_ItemImages = value;
					Invalidate();
				}
			}
		}
		/// <summary>
		/// Gets or sets the color to use when drawing the Items when the mouse is hovering over an Item.
		/// </summary>
		[Category("Appearance"), Description("The background color behind the OutlookBar's items, when the mouse is over them.")]
		public Color ItemMouseOverColor
		{
			get{ return _ItemMouseOverColor; }
			set
			{
				if (_ItemMouseOverColor != value)
				{
					_ItemMouseOverColor = value;
					Invalidate();
				}
			}
		}
		/// <summary>
		/// Gets or sets the color to use when an Item is selected.
		/// </summary>
		[Category("Appearance"), Description("The background color behind the OutlookBar's selected items.")]
		public Color ItemSelectedColor
		{
			get{ return _ItemSelectedColor; }
			set
			{
				if (_ItemSelectedColor != value)
				{
					_ItemSelectedColor = value;
					Invalidate();
				}
			}
		}
		/// <summary>
		/// Gets or sets the height of the control's panel buttons, when they are not  expanded.
		/// </summary>
		[Category("Appearance"), Description("The vertical size of the OutlookBar's panel buttons.")]
		public int PanelButtonHeight
		{
			get{ return _PanelButtonHeight; }
			set
			{
				if (_PanelButtonHeight != value)
				{
					_PanelButtonHeight = value;
					Invalidate();
				}
			}
		}
		/// <summary>
		/// Gets or sets the font to be used when drawing the Panels in the control.
		/// </summary>
		[Category("Appearance"), Description("The font used in each of the OutlookBar's panel buttons.")]
		public Font PanelFont
		{
			get
			{
				if (_PanelFont == null)
					_PanelFont = Font;
				return _PanelFont;
			}
			set
			{
				if (_PanelFont != value)
				{
					_PanelFont = value; 
					Invalidate();
				}
			}
		}
		/// <summary>
		/// Gets or sets the ForeColor to be used when drawing the Panel text.
		/// </summary>
		[Category("Appearance"), Description("Determines the color of the panel button text."), DefaultValue(typeof(Color), "Black")]
		public Color PanelForeColor
		{
			get{ return _PanelForeColor; }
			set
			{
				if (_PanelForeColor != value)
				{
					_PanelForeColor = value;
					Invalidate();
				}
			}
		}
		/// <summary>
		/// Gets or sets the ImageList that contains the images used in the Panel portions of the control.
		/// </summary>
		[Category("Appearance"), Description("Contains a reference to the ImageList which provide images for the control's Panels.")]
		public ImageList PanelImages
		{
			get{ return _PanelImages; }
			set
			{
				if (_PanelImages != value)
				{
					_PanelImages = value;
					Invalidate();
				}
			}
		}
		/// <summary>
		/// Gets or sets the OutlookBar's Panel collection.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		[Category("Appearance"), Description("The OutlookBar's Panel collection.")]
		public OutlookBarPanelCollection Panels
		{
			get{ return _Panels; }
			set
			{
				if (_Panels != value)
				{
					_Panels = value;
					Invalidate();
				}
			}
		}
		/// <summary>
		/// Gets or sets the OutlookBar's Item collection.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		[Category("Appearance"), Description("The OutlookBar's Collection of Items.")]
		public OutlookBarItemCollection Items
		{
			get{ return _Items; }
			set
			{
				if (_Items != value)
				{
					_Items = value;
					Invalidate();
				}
			}
		}
		/// <summary>
		/// Gets or sets whether an Item should remain selected after it has been clicked.
		/// </summary>
		[Category("Appearance"), Description("Determines whether the items remain pushed down, radio button style.")]
		public bool PersistentItemSelection
		{
			get{ return _PersistentItemSelection; }
			set
			{
				if (_PersistentItemSelection != value)
				{
					_PersistentItemSelection = value;
					Invalidate();
				}
			}
		}
		#endregion

		#region Member Variables
		internal Bitmap					_ItemAreaBackground;

		Rectangle _ItemArea = new Rectangle();
		
		private BorderStyle				_BorderStyle = BorderStyle.Sunken;
		private int						_PanelButtonHeight = 25;
		private Color					_ItemMouseOverColor = Color.Gray;
		private Color					_ItemSelectedColor = Color.Silver;

		private int						_MouseOverPanelIndex = -1;
		private int						_SelectedItemIndex = -1;
		private int						_MouseOverItemIndex = -1;

		private OutlookBarPanelCollection _Panels;
		private OutlookBarItemCollection _Items;
		private int						_SelectedPanelIndex = 0;

		private Font					_ItemFont;
		private Font					_PanelFont;
		
		private Color					_ItemForeColor;
		private Color					_PanelForeColor;

		private bool					_PersistentItemSelection = false;
		private bool					_MouseDown;

		private ImageList				_ItemImages;
		private ImageList				_PanelImages;
		
		//Scrolling Support
		private int						_StartingItemIndex;
		private bool					_ItemsBelow;
		private Rectangle				_ScrollDownRect = new Rectangle(0,0,0,0);
		private Rectangle				_ScrollUpRect = new Rectangle(0,0,0,0);
		private bool					_ScrollDownClicked;
		private bool					_ScrollUpClicked;
		#endregion

		#region Constructor
		/// <summary>
		/// Constructor sets up default values for the control.
		/// </summary>
		public OutlookBar()
		{
			BackColor	= System.Drawing.Color.Silver;
			ItemForeColor  = Color.Black;
			PanelForeColor  = Color.Black;
			Width = 150;
			Dock = DockStyle.Left;
			BringToFront();
			
			_Panels = new OutlookBarPanelCollection(this);
			_Items = new OutlookBarItemCollection(this);
			
			_Panels.OnClearing += new EventHandler(OnClearingPanels);
			_Panels.OnCleared += new EventHandler(OnClearedPanels);
			_Panels.OnRemoving += new CollectionChangeEventHandler(OnRemovingPanel);
			_Panels.OnRemoved += new CollectionChangeEventHandler(OnRemovedPanel);	

			SetStyle(ControlStyles.UserPaint, true);
			SetStyle(ControlStyles.AllPaintingInWmPaint, true);
			SetStyle(ControlStyles.DoubleBuffer, true);		
			SetStyle(ControlStyles.ResizeRedraw, true);
		}
		/// <summary>
		/// Destructor clears the panel collection.
		/// </summary>
		~OutlookBar()
		{
			_Panels.Clear();
		}
		#endregion

		#region Public Methods
		/// <summary>
		/// This method returns whether the OutlookBar's items are scrolling vertically or not.
		/// </summary>
		/// <returns>True if the OutlookBar's items are scrolling vertically, False otherwise.</returns>
		private bool ScrollingItems()
		{
			return ( (_StartingItemIndex > 0) || (_ItemsBelow) );
		}		
		/// <summary>
		/// This method realizes the control on an off-screen bitmap and returns it.
		/// </summary>
		/// <param name="g">The graphics device to use when creating the bitmap.</param>
		/// <returns>The off-screen bitmap containing the realized control.</returns>
		public Image GetControlImage(Graphics g)
		{
			if (SelectedPanelIndex >= _Panels.Count)
				_SelectedPanelIndex = _Panels.Count - 1;

			Rectangle clientRect; 
			if ((BorderStyle == BorderStyle.Groove || BorderStyle == BorderStyle.Ridge))
				clientRect = new Rectangle (0, 0, this.Width - 2, this.Height - 2);
			else 
				clientRect = new Rectangle (0, 0, this.Width - 1, this.Height - 1);

			Bitmap bmp = new Bitmap(clientRect.Width + 2, clientRect.Height + 2 ,g);
			Graphics bmpGraphics = Graphics.FromImage(bmp);
		
			CanvasUtilities.DrawBorder(bmpGraphics, ref clientRect, _BorderStyle);				
		
			RealizePanels(clientRect);	
			foreach (OutlookBarPanel panel in _Panels)
			{
				panel.ButtonState = CustomButtonState.Normal;
				panel.PaintSelf(bmpGraphics);
			}
		
			_ItemArea.X = clientRect.X;
			_ItemArea.Y = clientRect.Y + ((_SelectedPanelIndex + 1) * (PanelButtonHeight + 1) );
			_ItemArea.Height = clientRect.Height - (_Panels.Count * (PanelButtonHeight + 1));
			_ItemArea.Width = clientRect.Width;
				
			{
				if (this.BackgroundImage == null) {
					//Fill the entire area below the Outlook Bar panels
					bmpGraphics.FillRectangle(new SolidBrush(BackColor), new Rectangle(_ItemArea.X + 0, _ItemArea.Y + 0, _ItemArea.Width, _ItemArea.Height));
				} else {
					//fill the entire area Outlook Bar Client Area
					if (_ItemAreaBackground == null
						|| _ItemAreaBackground.Width != this.Width 
						|| _ItemAreaBackground.Height != this.Height) {
							this._ItemAreaBackground = new Bitmap(this.Width, this.Height);
						}

					Graphics backgroundGraphics	= Graphics.FromImage(_ItemAreaBackground);

					TextureBrush textureBrush = new TextureBrush(this.BackgroundImage);
					// filled where it is copied from below
					backgroundGraphics.FillRectangle(textureBrush, _ItemArea);
					bmpGraphics.DrawImage(_ItemAreaBackground, _ItemArea, _ItemArea.X, _ItemArea.Y, _ItemArea.Width, _ItemArea.Height, GraphicsUnit.Pixel);
					textureBrush.Dispose();
					backgroundGraphics.Dispose();
				}
			}
		
			RealizeItems();	
			{
				if (SelectedPanel != null)
				{
					ArrayList children = GetPanelsChildren(SelectedPanel);
					for (int i = _StartingItemIndex; i < children.Count; i++)
					{
						OutlookBarItem item = children[i] as OutlookBarItem;

						if ( (SelectedItem == item) && (_PersistentItemSelection == true || _MouseDown ==  true) )												
							item.PaintSelf(bmpGraphics, OutlookItemState.Selected);																							
						else
							item.PaintSelf(bmpGraphics, OutlookItemState.Normal);
					}
				}	
				_ScrollDownRect.Width = 0;_ScrollDownRect.Height = 0;
				_ScrollUpRect.Width = 0;_ScrollUpRect.Height = 0;			

				//Paint Scroll Buttons if we're scrolling
				if (ScrollingItems())
				{
					//Paint Up Scroll Button
					if (_StartingItemIndex > 0)
					{
						_ScrollDownRect.Width = 14;
						_ScrollDownRect.Height = 14;
						_ScrollDownRect.X = _ItemArea.Width-20;
						_ScrollDownRect.Y = _ItemArea.Y + 6;
					}					

					//Paint Down Scroll Button
					if (_ItemsBelow)
					{
						_ScrollUpRect.Width = 14;
						_ScrollUpRect.Height = 14;
						_ScrollUpRect.X = _ItemArea.Width-20;
						if (_ItemArea.Height > 41)
							_ScrollUpRect.Y = _ItemArea.Y + _ItemArea.Height - 20;
						else
							_ScrollUpRect.Y = _ScrollDownRect.Y + _ScrollDownRect.Height + 1;
					}

					//Clip the scroll bustton if their rectangle's too big
					_ScrollUpRect.Intersect(_ItemArea);
					_ScrollDownRect.Intersect(_ItemArea);
					if (_ScrollDownRect.Height < 14)
						_ScrollDownRect.Height -= 1;
					if (_ScrollUpRect.Height < 14)
						_ScrollUpRect.Height -= 1;


					//Create an arrow bitmap
					Bitmap bmpScrollButton = new Bitmap(14,14);
					Graphics gScrollButton = Graphics.FromImage(bmpScrollButton);

					//Arrows are made of polygons
					Point[] points = new Point[3];				
							
					//Show an "up" scroll button if there are items on top
					if (_StartingItemIndex > 0)
					{
						gScrollButton.FillRectangle(new SolidBrush(SystemColors.Control), new Rectangle(0,0,14,14));
						points[0].X = 2;	points[0].Y = 10;
						points[1].X = 12; points[1].Y = 10;
						points[2].X = 7;	points[2].Y = 4;
						gScrollButton.FillPolygon(new SolidBrush(SystemColors.MenuText), points);

						bmpGraphics.DrawImage(bmpScrollButton, _ScrollDownRect, 0,0, _ScrollDownRect.Width, _ScrollDownRect.Height, GraphicsUnit.Pixel);						
						CanvasUtilities.DrawButton(bmpGraphics, _ScrollDownRect, CustomButtonState.Normal);
					}

					//Show a "down" scroll button if there are items on the bottom
					if (_ItemsBelow)					
					{
						gScrollButton.FillRectangle(new SolidBrush(SystemColors.Control), new Rectangle(0,0,14,14));
						points[0].X = 3;	points[0].Y = 5;
						points[1].X = 12; points[1].Y = 5;
						points[2].X = 7;	points[2].Y = 10;
						gScrollButton.FillPolygon(new SolidBrush(SystemColors.MenuText), points);

						bmpGraphics.DrawImage(bmpScrollButton, _ScrollUpRect, 0,0, _ScrollUpRect.Width, _ScrollUpRect.Height, GraphicsUnit.Pixel);						
						CanvasUtilities.DrawButton(bmpGraphics, _ScrollUpRect, CustomButtonState.Normal);
					}
				}			
			}
			
			bmpGraphics.Dispose();
			return bmp;
		}
		/// <summary>
		/// This method returns the OutlookBar panel that contains the passed in point.
		/// </summary>
		/// <param name="pt">The point to test.</param>
		/// <returns>The index of the panel that contains the passed in point.</returns>
		public int GetIndexofPanelAt(Point pt)
		{
			for (int i = 0; i < Panels.Count; i++)
			{
				OutlookBarPanel panel = Panels[i];
				if (panel.ClientRect.Contains(pt))
					return i;
			}	
			return -1;
		}
		#endregion

		#region Overrides
		/// <summary>
		/// Draws the control's off-screen image onto the control.
		/// </summary>
		/// <param name="e">A PaintEventArgs object that contains the event data.</param>
		protected override void OnPaint(PaintEventArgs e)
		{
			using (Image image = GetControlImage(e.Graphics))
				e.Graphics.DrawImage(image, new Rectangle(0,0,Width, Height), 0,0, Width, Height, GraphicsUnit.Pixel);
		}
		/// <summary>
		/// This method handles mouse flyover effects.
		/// </summary>
		/// <param name="e">A MouseEventArgs object that contains the event data.</param>
		protected override void OnMouseMove(MouseEventArgs e)
		{
			Point pt = new Point(e.X, e.Y);
			int panelIndex = -1;
			int itemIndex = -1;
			for(int i = 0; i < _Panels.Count; i++)
			{
				Rectangle r = _Panels[i].ClientRect;
				if (r.Contains(pt))
				{
					panelIndex = i;
					break;
				}
			}
			OutlookBarPanel panel = _Panels[_SelectedPanelIndex];
			if (panel != null)
			{
				for (int i = 0; i < _Items.Count; i++)
				{
					OutlookBarItem item = _Items[i];
					if (panel.Equals(item.ParentPanel))					
					{
						if (item.ClientRect.Contains(pt))
						{
							itemIndex = i;
							break;
						}
					}
				}
			}
			if (panelIndex != _MouseOverPanelIndex)
			{
				if (_MouseOverPanelIndex > -1)
				{
					_Panels[_MouseOverPanelIndex].ButtonState = CustomButtonState.Normal;
					_Panels[_MouseOverPanelIndex].PaintSelf(CreateGraphics());
				}

				_MouseOverPanelIndex = panelIndex;

				if (_MouseOverPanelIndex > -1)
				{
					_Panels[_MouseOverPanelIndex].ButtonState = CustomButtonState.Flyover;
					_Panels[_MouseOverPanelIndex].PaintSelf(CreateGraphics());
				}
			}
			if (itemIndex != _MouseOverItemIndex)
			{
				if (_MouseOverItemIndex > -1)
				{
					if (_MouseOverItemIndex == _SelectedItemIndex && _PersistentItemSelection)
						_Items[_MouseOverItemIndex].PaintSelf(CreateGraphics(), OutlookItemState.Selected);				
					else
						_Items[_MouseOverItemIndex].PaintSelf(CreateGraphics(), OutlookItemState.Normal);
				}

				_MouseOverItemIndex = itemIndex;
							
				if (itemIndex > -1)
				{
					if (_MouseOverItemIndex == _SelectedItemIndex)
					{
						if (_PersistentItemSelection || _MouseDown)
							_Items[_MouseOverItemIndex].PaintSelf(CreateGraphics(), OutlookItemState.Selected);						
						else
							 _Items[_MouseOverItemIndex].PaintSelf(CreateGraphics(), OutlookItemState.MouseOver);						
					}
					else
						 _Items[_MouseOverItemIndex].PaintSelf(CreateGraphics(), OutlookItemState.MouseOver);						
				}
			}
		}
		/// <summary>
		/// This method handles changing the position of the selected panel when a panel is clicked.
		/// </summary>
		/// <param name="e">A MouseEventArgs object that contains the event data.</param>
		protected override void OnMouseDown(MouseEventArgs e)
		{
			Point pt = new Point(e.X, e.Y);

			//handle deadzone navigation for scrolling items
			if (ScrollingItems())
			{
				if (_ScrollDownRect.Contains(pt))
				{
					_ScrollDownClicked = true;					
					CanvasUtilities.DrawButton(CreateGraphics(), _ScrollDownRect, CustomButtonState.Pushed);
					return;
				}
				else if (_ScrollUpRect.Contains(pt))
				{
					_ScrollUpClicked = true;					
					CanvasUtilities.DrawButton(CreateGraphics(), _ScrollUpRect, CustomButtonState.Pushed);
					return;
				}
			}

			int panelIndex = -1;
			for(int i = 0; i < _Panels.Count; i++)
			{
				Rectangle r = _Panels[i].ClientRect;
				if (r.Contains(pt))
				{
					panelIndex = i;
					break;
				}
			}
			if (panelIndex > -1)
			{	
				if (SelectedPanelIndex != panelIndex)
				{
					_SelectedItemIndex = -1;
					_StartingItemIndex = 0;
					int oldIndex = SelectedPanelIndex;
					SelectedPanelIndex = panelIndex;
					if (PanelChanged != null)
					{
						OutlookBarPanelChangedEventArgs pce = new OutlookBarPanelChangedEventArgs(_Panels[oldIndex], SelectedPanel);
						PanelChanged(this, pce);
					}
				}
				//raise a click event anyway
				if(PanelClicked != null)
					PanelClicked(SelectedPanel, e);				
			}

			int itemIndex = -1;
			if (SelectedPanel != null)
			{
				for (int i = 0; i < _Items.Count; i++)
				{
					OutlookBarItem item = _Items[i];
					if (item.ClientRect.Contains(pt))
					{
						itemIndex = i;
						break;
					}
				}
			}
			if (itemIndex > -1)
			{
				if (SelectedItemIndex != itemIndex)
				{
					int oldIndex = SelectedItemIndex;
					if (oldIndex > -1)
					{
						OutlookBarItem old = _Items[oldIndex];
						if (old != null)
							old.PaintSelf(CreateGraphics(), OutlookItemState.Normal);
					}
					SelectedItemIndex = itemIndex;
					if (ItemChanged != null)
					{
						OutlookBarItemChangedEventArgs ice = new OutlookBarItemChangedEventArgs(_Items[oldIndex], _Items[SelectedItemIndex]);
						ItemChanged(this, ice);
					}
				}
				SelectedItem.PaintSelf(CreateGraphics(), OutlookItemState.Selected);
				if (ItemClicked != null)	
					ItemClicked(SelectedItem, e);
				_MouseDown = true;
			}
			
			if (panelIndex > -1)
				Invalidate();			
		}
		/// <summary>
		/// This method handles mouse flyover effects.
		/// </summary>
		/// <param name="e">A MouseEventArgs object that contains the event data.</param>
		protected override void OnMouseUp(MouseEventArgs e)
		{
			Point pt = new Point(e.X, e.Y);

			//handle deadzone navigation for scrollable items
			if (_ScrollDownClicked)
			{
				_ScrollDownClicked = false;
				CanvasUtilities.DrawButton(CreateGraphics(), _ScrollDownRect, CustomButtonState.Normal);
				_StartingItemIndex--;
				Invalidate();	
				return;//Prevent the OnMouseUp from getting thrown
			}
			else if (_ScrollUpClicked)
			{
				_ScrollUpClicked = false;
				CanvasUtilities.DrawButton(CreateGraphics(), _ScrollUpRect, CustomButtonState.Normal);
				_StartingItemIndex++;
				Invalidate();
				return;//Prevent the OnMouseUp from getting thrown
			}
			
			if (_MouseDown)
			{
				_MouseDown = false;
				if (PersistentItemSelection)
					SelectedItem.PaintSelf(CreateGraphics(), OutlookItemState.Selected);
				else
				{
					Rectangle r = SelectedItem.ClientRect;
					if (r.Contains(pt))
						SelectedItem.PaintSelf(CreateGraphics(), OutlookItemState.MouseOver);
					else
						SelectedItem.PaintSelf(CreateGraphics(), OutlookItemState.Normal);
				}
			}
			if (SelectedPanel != null)
			{
				if (SelectedPanel.ClientRect.Contains(pt))
				{
					SelectedPanel.ButtonState = CustomButtonState.Flyover;
					SelectedPanel.PaintSelf(CreateGraphics());
				}
			}
		}
		/// <summary>
		/// Handles repainting the control when the mouse leaves its area.
		/// </summary>
		/// <param name="e">An EventArgs object that contains the event data.</param>
		protected override void OnMouseLeave(EventArgs e)
		{
			if (_MouseOverPanelIndex > -1)
			{
				_Panels[_MouseOverPanelIndex].ButtonState = CustomButtonState.Normal;
				_Panels[_MouseOverPanelIndex].PaintSelf(CreateGraphics());
				_MouseOverPanelIndex = -1;
			}
			if (_MouseOverItemIndex > -1)
			{
				OutlookBarItem item = _Items[_MouseOverItemIndex];
				if (PersistentItemSelection && _SelectedItemIndex == _MouseOverItemIndex)
					item.PaintSelf(CreateGraphics(), OutlookItemState.Selected);
				else
					item.PaintSelf(CreateGraphics(), OutlookItemState.Normal);
				
				_MouseOverItemIndex = -1;
			}
		}
		#endregion

		#region Internal Methods
		/// <summary>
		/// This method handles repainting the control when information has been changed
		/// in an OutlookBarPanel.
		/// </summary>
		/// <param name="panel">The panel that was changed.</param>
		[Description("This is used by the panels to notify the OutlookBar of changes.")]
		internal void OnPanelChanged(OutlookBarPanel panel)
		{
			panel.PaintSelf(CreateGraphics());
		}
		/// <summary>
		/// This method handles repainting the control when information has been changed
		/// in an OutlookBarItem.
		/// </summary>
		/// <param name="item">The item that was changed.</param>
		[Description("This is used by the items to notify the OutlookBar of changes.")]
		internal void OnItemChanged(OutlookBarItem item)
		{
			item.PaintSelf(CreateGraphics(), OutlookItemState.Normal);
		}
		#endregion

		#region Collection Methods/Events
		/// <summary>
		/// Member called when the control is prepared to clear out the collection.
		/// </summary>
		/// <param name="sender">The object that raised the event(should be the OutlookBarPanelCollection.</param>
		/// <param name="e">An EventArgs object that contains the event data.</param>
		protected virtual void OnClearingPanels(object sender, EventArgs e)
		{
			Invalidate();
		}
		/// <summary>
		/// Member called when the collection is cleared.
		/// </summary>
		/// <param name="sender">The object that raised the event(should be the OutlookBarPanelCollection.</param>
		/// <param name="e">An EventArgs object that contains the event data.</param>
		protected virtual void OnClearedPanels(object sender, EventArgs e)
		{
			Invalidate();
		}
		/// <summary>
		/// Member called when an item is about to be removed from the collection.
		/// </summary>
		/// <param name="sender">The object that raised the event(should be the OutlookBarPanelCollection.</param>
		/// <param name="e">An CollectionChangeEventArgs object that contains the event data.</param>
		protected virtual void OnRemovingPanel(object sender, CollectionChangeEventArgs e)
		{
			Invalidate();
		}
		/// <summary>
		/// Member called when an item has been removed from the collection.
		/// </summary>
		/// <param name="sender">The object that raised the event(should be the OutlookBarPanelCollection.</param>
		/// <param name="e">An CollectionChangeEventArgs object that contains the event data.</param>
		protected virtual void OnRemovedPanel(object sender, CollectionChangeEventArgs e)
		{
			if (SelectedPanelIndex >= Panels.Count)
				SelectedPanelIndex = _Panels.Count - 1;
			Invalidate();
		}
		#endregion

		#region Protected Methods
		/// <summary>
		/// This method determines the buttons rects for each panel.
		/// </summary>
		/// <param name="clientRect">The client area.</param>
		private void RealizePanels(Rectangle clientRect)
		{
			if (Panels.Count == 0)
			{
				SelectedPanelIndex = -1;
				return;
			}
			if (SelectedPanelIndex == -1)
				SelectedPanelIndex = 0;

			for (int i = 0; i < _Panels.Count; i++)
			{
				OutlookBarPanel panel = _Panels[i];
				if (panel != null)
				{
					Rectangle buttonRect = new Rectangle();
					buttonRect.Height = PanelButtonHeight;
					buttonRect.X = clientRect.X;
					buttonRect.Width = clientRect.Width - 1;
					if (i <= SelectedPanelIndex)
						buttonRect.Y = clientRect.Y + ((PanelButtonHeight + 1) * i);
					else
						buttonRect.Y = clientRect.Y + clientRect.Height - ((PanelButtonHeight + 1) * (_Panels.Count - i));
				
					if (buttonRect.Y < clientRect.Y + ((PanelButtonHeight + 1) * i))
						buttonRect.Y = clientRect.Y + ((PanelButtonHeight + 1) * i);

					panel.ClientRect = buttonRect;
				}
			}
		}
		/// <summary>
		/// This method returns an ArrayList of all the items in the passed in panel.
		/// </summary>
		/// <param name="panel">The panel from which to return the OutlookBarItems.</param>
		/// <returns>An array of items contained within the passed in panel.</returns>
		protected ArrayList GetPanelsChildren(OutlookBarPanel panel)
		{
			ArrayList arr = new ArrayList();
			foreach(OutlookBarItem item in _Items)
			{
				if (panel.Equals(item.ParentPanel))
					arr.Add(item);
			}
			return arr;
		}
		#endregion
		/// <summary>
		/// This method determines the item area client rects.
		/// </summary>
		private void RealizeItems()
		{			
			_ItemsBelow = false;
			if (Panels.Count == 0 || _SelectedPanelIndex < 0)				
				return;
			
			OutlookBarPanel panel = _Panels[_SelectedPanelIndex];			

			if (_Items.Count == 0)
				return;

			//The '55' is a magic number to make the buttons large enough.
			int itemHeight = 0;
			if (_Panels[_SelectedPanelIndex].ItemStyle == OutlookItemStyle.LargeIcon)
				itemHeight = 55;
			else
				itemHeight = 23;

			int yClipMax = _ItemArea.Y + _ItemArea.Height;

			//Fix problems with items not repainting missing shortcut buttons
			for(int i = 0; i < _Items.Count; i++)
			{
				Rectangle r = _Items[i].ClientRect;
				r.X = 0;
				r.Y = 0;
				r.Width = 0;
				r.Height = 0;
				_Items[i].ClientRect = r;
			}

			if (Panels.Count > 0 && _SelectedPanelIndex > -1)
			{
				ArrayList children = GetPanelsChildren(SelectedPanel);
				for (int i = _StartingItemIndex; i < children.Count; i++)
				{
					Rectangle itemArea = (children[i] as OutlookBarItem).ClientRect;
					itemArea.Width = _ItemArea.Width;
					itemArea.X = _ItemArea.X;
					itemArea.Height = itemHeight;
					if (_StartingItemIndex == 0)
						itemArea.Y = _ItemArea.Y + ((i + 1) * 3) + (i * itemHeight);
					else
					{
						int shownIndex = i - _StartingItemIndex;
						itemArea.Y = _ItemArea.Y + ((shownIndex + 1) * 3) + (shownIndex * itemHeight);
					}

					if (itemArea.Y >= yClipMax)
					{
						itemArea.Height = 0;
						_ItemsBelow = true;
					}
					else if (itemArea.Y + itemArea.Height > yClipMax)
					{
						itemArea.Height = yClipMax - itemArea.Y;
						if (itemArea.Height < itemHeight * .85)
							_ItemsBelow = true;
					}
					(children[i] as OutlookBarItem).ClientRect=  itemArea;		
				}
			}
		}		
	}

}
