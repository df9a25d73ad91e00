/*
 * Builds a Region from a bitmap that covers every pixel not matching a transparent color, or only
 * the matching pixels when invertRegion is set. Each row is scanned for runs of pixels that belong
 * in the region. Each run becomes a one-pixel-high rectangle in a GraphicsPath, from which the
 * region is made.
 */
using System;
using System.Drawing;

namespace BriviNix.ElementsEx {
   public class RegionGen {
      public static Region BitmapToRegion(Bitmap bitmap, TransparentColorSource colorSource, 
        Color transparentColor, bool invertRegion) {
         if (bitmap == null)
            throw new ArgumentNullException("bitmap");

         Region r		 = null;
         GraphicsUnit units= GraphicsUnit.Pixel;
         RectangleF rf    = bitmap.GetBounds(ref units);
         
         Rectangle rWindow = new Rectangle((int)rf.Left, (int)rf.Top, (int)rf.Width, (int)rf.Height);
         int width         = rWindow.Width;
         int height        = rWindow.Height;

         // For the corner sources the transparent color is read from that pixel; for any other
         // source the color passed in is kept.
         switch (colorSource)
         {
            case TransparentColorSource.LowerLeftPixel:
               transparentColor = bitmap.GetPixel(0, height - 1);
               break;

            case TransparentColorSource.LowerRightPixel:
               transparentColor = bitmap.GetPixel(width - 1, height - 1);
               break;

            case TransparentColorSource.UpperLeftPixel:
               transparentColor = bitmap.GetPixel(0, 0);
               break;

            case TransparentColorSource.UpperRightPixel:
               transparentColor = bitmap.GetPixel(width - 1, 0);
               break;
         }

         int iTransparentColor = transparentColor.ToArgb();

         // Locking as 32-bit ARGB gives one int per pixel in the same layout as ToArgb, so pixels
         // compare directly with the transparent color.
         System.Drawing.Imaging.BitmapData bd = 
            bitmap.LockBits(rWindow, System.Drawing.Imaging.ImageLockMode.ReadOnly, 
               System.Drawing.Imaging.PixelFormat.Format32bppArgb);

         try
         {
            long lImgAddr	= (long)bd.Scan0;
            System.Drawing.Drawing2D.GraphicsPath gp = new System.Drawing.Drawing2D.GraphicsPath();
            int[] pixels	= new int[width];

            int lineAddr	= 0;

            for (int y = 0; y < height; y++)
            {
               // Rows are addressed by Stride, since a row in memory may be longer than width
               // times four bytes.
               lineAddr  = bd.Stride * y;
               System.Runtime.InteropServices.Marshal.Copy(new IntPtr(lImgAddr + lineAddr), pixels, 0, width);

               for (int x = 0; x < width; x++)
               {
						if (invertRegion ? pixels[x] == iTransparentColor : pixels[x] != iTransparentColor)
						{
							int curX = x;

							while (x < width && (invertRegion ? iTransparentColor == pixels[x] : iTransparentColor != pixels[x]))
								x++;

							// The run ends at x, so pixels [T, A, A, T] in row 0, with T
							// transparent, give Rectangle(1, 0, 2, 1). The pixel that stopped the
							// run lies outside the region, so the for loop skipping it loses
							// nothing.
							gp.AddRectangle(new Rectangle(curX, y, x - curX, 1));
						}
               }
            }
            r = new Region(gp);
            gp.Dispose();
         }
         finally
         {
            bitmap.UnlockBits(bd);
         }

         return r;
      }


   }
}
