/*
 * Represents one panel button of an OutlookBar. The owning bar is reached through the collection
 * set by the bar: changing ImageIndex or ItemStyle repaints the bar, and a text change is passed
 * to it through OnPanelChanged. The bar assigns ClientRect and ButtonState, and PaintSelf draws
 * the button, an optional image from the bar's panel image list, and the caption. The items of the
 * panel read ItemStyle to choose their own layout.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.ComponentModel;
using System.Resources;

namespace BriviNix.ElementsEx
{
	[Serializable]
    [DefaultProperty("Text")]
    [System.ComponentModel.ToolboxItem(false)]
	public class OutlookBarPanel : System.Windows.Forms.Control
	{
        private BaseCollection _collection;
        OutlookItemStyle _ItemStyle;
		
		public OutlookBarPanel()
		{
		}

        public OutlookBarPanel(OutlookBar owner)
        {            
        }

        [System.ComponentModel.Browsable( false )]
        public override System.Drawing.Image BackgroundImage 
        {
            get {return base.BackgroundImage;}
            set {base.BackgroundImage = value;}
        }

		/// <summary>
		/// Set by the owning collection; while it is null no notifications are sent and PaintSelf
		/// draws nothing.
		/// </summary>
		protected internal  BaseCollection Collection
		{
			get{return _collection;}
			set{_collection = value;}
		}

        [Description("Determines which image in the associated ImageList will be displayed in the PanelButton.")]
        [Category("Appearance")]
        public int ImageIndex
        {
            get{return _imageIndex;}
            set 
            {
                if (_imageIndex != value)
                {
                    _imageIndex = value;
                    // a panel set up before it joins a bar has no bar to repaint yet
                    if (_collection != null && _collection.Owner is OutlookBar)
                        (_collection.Owner as OutlookBar).Invalidate();
                }
            }
        }

        [Category("Appearance")]
        [Description("Determines how this panel's items will be displayed.")]
        public OutlookItemStyle ItemStyle
        {
            get{return _ItemStyle;}
            set
            {
                if(_ItemStyle != value)
                {
                    _ItemStyle = value;
                    // a panel set up before it joins a bar has no bar to repaint yet
                    if (_collection != null && _collection.Owner is OutlookBar)
                        (_collection.Owner as OutlookBar).Invalidate();
                }
            }
        }

        private Rectangle _ClientRect = new Rectangle();
        /// <summary>
        /// -1 means no image; PaintSelf also ignores indexes past the end of the bar's panel image
        /// list.
        /// </summary>
        private int _imageIndex = -1;
        protected internal Rectangle ClientRect
        {
            get{return _ClientRect;}
            set{_ClientRect = value;}
        }

		public override string Text 
		{
			get { return base.Text; }
			set 
			{
				if(base.Text != value)
				{
					base.Text = value;
					// Only a real change notifies the bar, so setting the same text again costs
					// nothing.
					FirePanelChangedEvent();
				}
			}
		}

        CustomButtonState _ButtonState;
        /// <summary>
        /// Chosen by the bar and passed to DrawButton in PaintSelf to decide how the button looks.
        /// </summary>
        protected internal CustomButtonState ButtonState
        {
            get{return _ButtonState;}
            set{_ButtonState = value;}
        }

        private void FirePanelChangedEvent()
        {
            // No notification is sent while the control is being disposed.
            if (Disposing == true)
                return;
            if (_collection != null)
            {
                OutlookBar ownerBar = _collection.Owner as OutlookBar;
                ownerBar.OnPanelChanged(this);
            }
        }

        protected internal void PaintSelf(Graphics g)
        {
            if(_collection != null)
            {
                OutlookBar owner = _collection.Owner as OutlookBar;
                // A panel that has no area yet draws nothing.
                if(ClientRect.Height < 1 || ClientRect.Width < 1)
                    return;

                g.FillRectangle(new SolidBrush(SystemColors.Control)
                    , ClientRect);

                CanvasUtilities.DrawButton(g, ClientRect, ButtonState);

                int stringHeight = CanvasUtilities.TextHeight(this.Text,
                    this.Font, g);
                int stringWidth = CanvasUtilities.TextWidth(this.Text,
                    this.Font, g);

                Rectangle imgRect = new Rectangle(0,0,0,0);

                if (ImageIndex > -1 
                    && owner.PanelImages != null
                    && ImageIndex < owner.PanelImages.Images.Count)
                {
                    Image panelImage = owner.PanelImages.Images[ImageIndex];
                    // X is fixed at 3 rather than offset by ClientRect.X, and Y centres the image:
                    // a panel at y 100 and 24 high with a 16-pixel image gives y 104.
                    imgRect.X = 3;
                    imgRect.Y = ClientRect.Y + (ClientRect.Height - panelImage.Height)/2;
                    imgRect.Height = panelImage.Height;
                    imgRect.Width = panelImage.Width;
                    // Images taller than the button are cut to its height, not scaled.
                    if(imgRect.Height > ClientRect.Height)
                        imgRect.Height = ClientRect.Height;
                   
                    g.DrawImage(panelImage, imgRect, 0, 0, imgRect.Width, imgRect.Height, GraphicsUnit.Pixel);
                }

                Rectangle stringRect = new Rectangle();
                // A drawn image leaves a non-zero height, which places the caption to the right of
                // the image; otherwise the caption is centred.
                if(imgRect.Height > 0)
                {
                    stringRect.X = ClientRect.X + imgRect.Width + 4;
                    stringRect.Width = ClientRect.Width - imgRect.Width - 4;
                }
                else
                {
                    // Example: a 60-pixel caption on a 200-pixel button starts 70 pixels in from
                    // the left edge.
                    stringRect.X = ClientRect.X + (ClientRect.Width - stringWidth)/2;
                    stringRect.Width = stringWidth + 1;
                }
                stringRect.Y =  ClientRect.Y + (ClientRect.Height - stringHeight)/2;
                stringRect.Height = stringHeight + 1;
                g.DrawString(Text, owner.PanelFont, new SolidBrush((owner).PanelForeColor), stringRect);
            }
        }

     
	}
}
