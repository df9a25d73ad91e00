/*
 * Represents one item on an OutlookBar panel. The owning bar is reached through Collection.Owner:
 * setters for the collection and the image index notify it through OnItemChanged, and a text
 * change invalidates it. The bar assigns ClientRect and ParentPanel, and PaintSelf then draws the
 * background, a mouse-over or selected highlight, the image and a clipped label inside that
 * rectangle. Its layout follows the parent panel's ItemStyle. OutlookItemStyle and
 * OutlookItemState choose the layout and the highlight.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;
using System.Resources;


namespace BriviNix.ElementsEx
{
    [Serializable]
    [DefaultProperty("Text")]
    [System.ComponentModel.ToolboxItem(false)]
    public class OutlookBarItem : System.Windows.Forms.Control
    {
        /// <summary>
        /// The owner of this collection is the bar used for notification, colours, fonts and the
        /// item image list.
        /// </summary>
        private BaseCollection _collection;
        private OutlookBarPanel _parentPanel;
        [System.ComponentModel.Browsable(false)]
        public override System.Drawing.Image BackgroundImage
        {
            get
            {
                return base.BackgroundImage;
            }
            set
            {
                base.BackgroundImage = value;
            }
        }
        /// <summary>
        /// Assigned by the bar; PaintSelf draws nothing when its width or height is below 1.
        /// </summary>
        public System.Drawing.Rectangle ClientRect
        {
            get { return _clientRect; }
            set { _clientRect = value; }
        }

        
        protected internal BaseCollection Collection
        {
            get{return _collection;}
            set
            {
                if (_collection != value)
                {
                    _collection = value;
                    // Joining or leaving a collection counts as an item change, so the bar hears
                    // about it.
                    FireItemChangedEvent();
                }
            }		
        }
        
        /// <summary>
        /// -1 means no image; PaintSelf also skips an index at or beyond the count of the bar's
        /// image list.
        /// </summary>
        public int ImageIndex
        {
            get { return _imageIndex; }
            set 
            {
                if (_imageIndex != value)
                {
                    _imageIndex = value;
                    FireItemChangedEvent();
                }
            }
        }

        public override string Text
        {
            get	{ return base.Text;  }
            set 
            {
                if (base.Text != value)
                {
                    base.Text = value;
                    //force-refresh
                    if(_collection != null)
                    {
                        OutlookBar bar = _collection.Owner as OutlookBar;
                        if(bar != null)
                            bar.Invalidate();
                    }
                }
            }
        }

        public OutlookBarPanel ParentPanel
        {
            get{return _parentPanel;}
            set
            {
                if(!value.Equals(_parentPanel))
                    _parentPanel = value;
            }
        }

        private Rectangle _clientRect = new Rectangle();
        private int _imageIndex = -1;
 

        public OutlookBarItem()
        {
		
        }

        private void FireItemChangedEvent()
        {
            // No notification is sent while the control is being disposed.
            if(Disposing)
                return;
            if(_collection != null && _collection.Owner != null)
            {
                OutlookBar ownerBar = _collection.Owner as OutlookBar;
                ownerBar.OnItemChanged(this);
            }
        }

        public void PaintSelf(Graphics g, OutlookItemState state)
        {
            if( _collection == null 
                || _clientRect.Width < 1 
                || _clientRect.Height < 1)
                return;

            OutlookBar owner = _collection.Owner as OutlookBar;
            if(ParentPanel == null)
                return;

            int imageWidth;

            Rectangle imgRect;

            // Large icons are 36 pixels wide and centred 2 pixels below the top: in a rect at x 0
            // and 100 wide the image starts at x 32. Small icons are 20 pixels wide, 3 pixels in
            // from the left.
            if(ParentPanel.ItemStyle == OutlookItemStyle.LargeIcon)
            {
                imageWidth = 36;
                imgRect = new Rectangle(_clientRect.Left + ( _clientRect.Width/2 - imageWidth/2),
                    _clientRect.Top + 2,
                    imageWidth,
                    imageWidth);
            }
            else
            {
                imageWidth = 20;
                imgRect = new Rectangle(_clientRect.Left + 3,
                    _clientRect.Top,
                    imageWidth,
                    imageWidth);
            }
    
            // Keeps the image inside the item when the item is smaller than the icon.
            imgRect.Intersect(_clientRect);

            if (owner.BackgroundImage != null)
            {
                // The source rectangle uses the same coordinates as the destination, so the bar's
                // background image lines up with the bar; both branches leave the rightmost 25
                // pixels of the item unfilled.
                g.DrawImage(owner._ItemAreaBackground,
                    _clientRect,
                    _clientRect.X,
                    _clientRect.Y,
                    _clientRect.Width-25,
                    _clientRect.Height,
                    GraphicsUnit.Pixel);
            }
            else
            {
                g.FillRectangle(new SolidBrush(owner.BackColor),
                    new Rectangle(_clientRect.X,_clientRect.Y,_clientRect.Width-25,_clientRect.Height));
            }

            switch(state)
            {
                case OutlookItemState.MouseOver:
                 g.FillRectangle(new SolidBrush(owner.ItemMouseOverColor), imgRect);
                    // Shrinking by one pixel keeps the border's right and bottom edges inside the
                    // filled area.
                    imgRect.Height -= 1;
                    imgRect.Width -= 1;
                    CanvasUtilities.DrawBorder(g, ref imgRect, BorderStyle.Flat );
                    break;
                case OutlookItemState.Selected:
                    g.FillRectangle(new SolidBrush(owner.ItemSelectedColor), imgRect);
                    imgRect.Height -= 1;
                    imgRect.Width -= 1;
                    CanvasUtilities.DrawButton(g, imgRect, CustomButtonState.Pushed );
                    break; 
                default:
                    break;
            }

            if (_imageIndex  > -1 
                && owner.ItemImages != null
                && _imageIndex < owner.ItemImages.Images.Count)
            {
                Image itemImage = owner.ItemImages.Images[_imageIndex];
                if (ParentPanel.ItemStyle == OutlookItemStyle.LargeIcon)
                {
                    // Large icons copy only the top-left part of the image that fits the 36-pixel
                    // square, while small icons scale the whole image into the 20-pixel square.
                    g.DrawImage(itemImage, imgRect, 0, 0, imgRect.Width, imgRect.Height, GraphicsUnit.Pixel);
                }
                else
                {
                    g.DrawImage(itemImage, imgRect, 0, 0, itemImage.Width, itemImage.Height, GraphicsUnit.Pixel);
                }
            }
    
            Rectangle stringRect = new Rectangle(0,0,0,0);
            int stringHeight = CanvasUtilities.TextHeight(this.Text,
                owner.ItemFont, g);
            int stringWidth = CanvasUtilities.TextWidth(this.Text,
                owner.ItemFont, g);

            if(ParentPanel.ItemStyle == OutlookItemStyle.SmallIcon)
            {
                // The label starts 26 pixels from the left edge and may be at most the width minus
                // 28 pixels; a 14-pixel-high label sits 3 pixels down, centred on the 20-pixel
                // icon.
                if(stringWidth > _clientRect.Width - (imageWidth + 8))
                    stringWidth = _clientRect.Width - (imageWidth + 8);
            
                stringRect.X = _clientRect.Left + imageWidth + 6;
                stringRect.Y =  _clientRect.Top + (imageWidth - stringHeight)/2;
                stringRect.Width = stringWidth;
                stringRect.Height = stringHeight;
            }
            else if(ParentPanel.ItemStyle == OutlookItemStyle.LargeIcon)
            {
                // Example: a 120-pixel label in a 100-pixel item is cut to 94 and starts at x 0 +
                // 3 + 2 = 5, below the icon.
                if(stringWidth > _clientRect.Width - 6)
                    stringWidth = _clientRect.Width - 6;
            
                stringRect.X = _clientRect.Left + (_clientRect.Width - stringWidth)/2 + 2;
                stringRect.Y =  _clientRect.Top + imageWidth + 3;
                stringRect.Width = stringWidth;
                stringRect.Height = stringHeight;
            }
            // The label is drawn only if some of it is left after clipping to the item.
            stringRect.Intersect(_clientRect);
            if(stringRect.Height > 0)
            {
                g.DrawString(this.Text, owner.ItemFont, 
                    new SolidBrush(owner.ItemForeColor), stringRect);
            }
        
        }
    }

    public enum OutlookItemStyle
    {
        LargeIcon,
        SmallIcon
    }

    public enum OutlookItemState
    {
        Normal,
        Selected,
        MouseOver
    }
}
