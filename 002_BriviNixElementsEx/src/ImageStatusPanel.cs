/*
 * Status panel that shows text, optionally together with an image. PaintSelf lets the base draw
 * the background and border, centres the text vertically and aligns it horizontally. It then
 * either stretches the image over the whole rectangle, with no text drawn, or draws the image at
 * the left with the text shifted to its right. A segmented image is treated as a horizontal strip
 * of square frames, each as wide as the image is tall, and SegmentIndex selects one.
 * SizeSelfToContents derives the width from the text plus the image or frame width.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Imaging;
using BriviNix.ElementsEx;

namespace BriviNix.ElementsEx
{
	public class ImageStatusPanel : BaseStatusPanel
	{
		private bool _transparentImage = true;
		private bool _stretchedImage = true;
		private Image _image;
		private bool _segmentedImage;
		private int _segmentCount = 1;
		private int _segmentIndex;

		public override void HideObjects(bool hide)
		{
			/* There's nothing to hide here */
		}

		internal override void PaintSelf(Rectangle r, Graphics g)
		{
			base.PaintSelf(r, g);

			int textHeight = CanvasUtilities.TextHeight(Text, Font, g);
			int textWidth = CanvasUtilities.TextWidth(Text, Font, g);

			int textTop = r.Top;

			if(BorderStyle == BorderStyle.Groove || BorderStyle == BorderStyle.Ridge)
			{
				textTop++;
			}

			if(textHeight < r.Height)
			{
				// Example: with r.Height 22 and a text height of 14, textTop moves down by
				// (22-14)/2 + 1 = 5.
				textTop += (r.Height - textHeight) / 2 + 1;
			}
			Rectangle textRect = r;
			textRect.Y = textTop;

			// Center and Right narrow the text rectangle only when the text fits. Otherwise the
			// full rectangle is used, as for Left. Example: with r.Width 100 and a text width of
			// 40, Center shifts X by 30 and Right shifts it by 60.
			if(Alignment == HorizontalAlignment.Center)
			{
				if(textWidth < textRect.Width)
				{
					textRect.Width = textWidth;
					textRect.X += (r.Width - textWidth) / 2;
				}
			}
			else if(Alignment == HorizontalAlignment.Right)
			{
				if(textWidth < textRect.Width)
				{
					textRect.Width = textWidth;
					textRect.X += r.Width - textWidth;
				}
			}

			StringFormat format = new StringFormat();
			format.FormatFlags = StringFormatFlags.NoWrap;
			if(_image != null) 
			{
				Rectangle imgRect;
				if (SegmentedImage) 
				{
					// Frames are square and laid out left to right. Example: a 64x16 image with
					// SegmentIndex 2 uses the source rectangle (32,0,16,16).
					imgRect = new Rectangle(SegmentIndex * _image.Height, 0, _image.Height, _image.Height);
				}
				else 
				{
					imgRect = new Rectangle(0, 0, _image.Width, _image.Height);
				}
				// Copying into a Bitmap makes Clone and GetPixel available for cutting out a frame
				// and sampling its colour.
				Bitmap bmp = new Bitmap(_image);
				if (SegmentedImage) 
				{
					bmp = bmp.Clone(imgRect, PixelFormat.Undefined);
				}
				ImageAttributes imgAttr = new ImageAttributes();
				if(_transparentImage)
				{
					// get the color from the far left bottom pixel
					Color keyColor = bmp.GetPixel(0, bmp.Height-1);
					imgAttr.SetColorKey(keyColor, keyColor);
				}

				// center the image within the box if image is smaller than the box
				if (bmp.Height <= r.Height ) 
				{
					// The image is only centred vertically when it fits. A taller image keeps r.Y
					// and is clipped or scaled by the drawing call.
					r.Y += (r.Height - bmp.Height)/2;
				}		

				if (_stretchedImage) 
				{
					g.DrawImage(bmp, r, 0, 0, bmp.Width, bmp.Height, GraphicsUnit.Pixel, imgAttr);
				}
				else 
				{
					// leave the image at its original size, then draw 
					// the text to the right of it
					g.DrawImage(bmp, r, 0, 0, r.Width, r.Height, GraphicsUnit.Pixel, imgAttr);
					// Example: with r.X 0, a 16-pixel-wide image and a text rectangle 100 wide,
					// the text starts at x = 18 with a width of 82, leaving a 2-pixel gap.
					Rectangle shiftedTextRect = new Rectangle(r.X + bmp.Width + 2, textRect.Y, textRect.Width - bmp.Width - 2 ,textRect.Height);

					g.DrawString(Text, Font, new SolidBrush(ForeColor), shiftedTextRect);
				}

			}
			else
			{
				g.DrawString(Text, Font, new SolidBrush(ForeColor), textRect);
			}
		}

		/// <summary>
		/// The panel's background and border alone, for a panel that draws its image itself.
		/// </summary>
		internal void PaintPanelBackground(Rectangle r, Graphics g)
		{
			// Calls the base implementation directly, skipping this class's text and image
			// drawing.
			base.PaintSelf(r, g);
		}

		internal override void SizeSelfToContents()
		{
			// Example: text 40 wide with a segmented 64x16 image gives 40 + 16 + 7 = 63, using the
			// frame width rather than the strip width. Without text the padding is 4 instead of 7.
			int textWidth = CanvasUtilities.TextWidth(Text, Font, CreateGraphics());
			if(Image == null)
			{
				Width = textWidth + 6;
			}
			else 
			{
				int extraSpace;

				if (Text == "") 
				{
					extraSpace = 4;
				}
				else
				{
					extraSpace = 7;
				}

				if (SegmentedImage) 
				{
					Width = textWidth + Image.Height + extraSpace;
				}
				else 
				{
					Width = textWidth + Image.Width + extraSpace;
				}
			}
		}

		/// <summary>
		/// Nothing is hosted on this panel, so there is nothing to attach when the collection
		/// changes.
		/// </summary>
		internal override void SetPanelObject() {}

		#region Properties

		[Category("Image"), Description("The Image which will appear in the panel."), DefaultValue(null)]
		public Image Image
		{
			get { return _image; }
			set 
			{ 
				if(_image != value)
				{
					// Segmentation is cleared before the new image is stored, which resets the
					// index and count. To segment a new image, set Image first and then set
					// SegmentedImage to true.
					SegmentedImage = false;
					_image = value;
					FirePanelChangedEvent(); 
				}
			}
		}

		[Category("Image"), Description("Determines whether the image will display with a transparent background."), DefaultValue(true)]
		public bool Transparent
		{
			get { return _transparentImage; }
			set 
			{ 
				if (_transparentImage != value) 
				{
					_transparentImage = value;
					FirePanelChangedEvent(); 
				}
			}
		}	

		[Category("Image"), Description("Determines whether the image will be stretched or compressed to fit the panel, or painted in its normal dimentions."), DefaultValue(true)]
		public bool Stretched
		{
			get { return _stretchedImage; }
			set 
			{
				if (_stretchedImage != value) 
				{
					_stretchedImage = value;
					FirePanelChangedEvent(); 
				}
			}
		}	

		[Category("Image"), Description("Tells the rendering engine if the assigned image is made up of multiple, even-sized segments."), DefaultValue(false)]
		public bool SegmentedImage
		{
			get { return _segmentedImage; }
			set 
			{ 
				if(_segmentedImage != value)
				{
					_segmentedImage = value;

					if(value) 
					{
						// Segmentation needs an image that is at least as wide as it is tall.
						// Example: 64x16 gives 4 segments. With no image, or a portrait one, the
						// flag is forced back to false and the count to 1, but the change event
						// still fires.
						if (_image != null && _image.Width >= _image.Height) 
						{
							_segmentCount = Convert.ToInt32(Math.Ceiling((double)(_image.Width/_image.Height)));
						}
						else 
						{
							_segmentedImage = false;
							_segmentCount = 1;
						}
					}
					else
					{
						_segmentIndex = 0;
						_segmentCount = 1;
					}
					FirePanelChangedEvent(); 
				}
			}
		}

		[Category("Image"), Description("Tells the rendering engine which segment of a segmented image to display."), DefaultValue(0)]
		public int SegmentIndex
		{
			get { return _segmentIndex; }
			set
			{
				// Values outside 0 to segmentCount-1, or equal to the current index, are ignored
				// silently, so the index can never point past the strip.
				if ((_segmentIndex != value) && (value > -1) && (value < _segmentCount)) 
				{
					_segmentIndex = value;
					FirePanelChangedEvent(); 
				}
			}
		}
		#endregion Properties

	}
}
