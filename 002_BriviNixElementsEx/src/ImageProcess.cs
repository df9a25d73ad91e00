/*
 * Makes lightened, darkened or grayed copies of an image by drawing it through a GDI+ color matrix
 * picked from a DrawStyle. The caller's destination image is reused when its size matches the
 * source; otherwise drawing starts from a clone of the source, so callers can keep passing the
 * returned image back in. The static fields hold the tuning factors for the matrices and are
 * shared by every caller, and the instance properties read and write those same static fields.
 */
using System.Drawing;
using System.Drawing.Imaging;

namespace BriviNix.ElementsEx
{ 
   public class ImageProcess
   {
      /// <summary>
      /// Off-diagonal weights for the light and dark styles. Each output channel gets the other two
      /// channels times this value added to itself, so positive values brighten and negative values
      /// darken.
      /// </summary>
      private static float _lightValue = 0.15f;
      private static float _lightLightValue = 0.25f;
      private static float _darkValue = -0.15f;
      private static float _darkDarkValue = -0.25f;
      /// <summary>
      /// Weights for the gray styles, where every output channel is the sum of the input channels
      /// times the factor.
      /// </summary>
      private static float _lightGrayValue = 0.6f;
      private static float _lightLightGrayValue = 0.7f;
      private static float _darkGrayValue = 0.4f;
      private static float _darkDarkGrayValue = 0.3f;
      public static float LightValue
      {
         get
         {
            return _lightValue;
         }
         set
         {
            _lightValue = value;
         }
      }
      public static float LightLightValue
      {
         get
         {
            return _lightLightValue;
         }
         set
         {
            _lightLightValue = value;
         }
      }
      public static float DarkValue
      {
         get
         {
            return _darkValue;
         }
         set
         {
            _darkValue = value;
         }
      }
      public static float DarkDarkValue
      {
         get
         {
            return _darkDarkValue;
         }
         set
         {
            _darkDarkValue = value;
         }
      }
      /// <summary>
      /// Although this is an instance property, it changes the static field, so setting it on any
      /// instance affects all of them.
      /// </summary>
      public float LightGrayValue
      {
         get
         {
            return _lightGrayValue;
         }
         set
         {
            _lightGrayValue = value;
         }
      }
      public float LightLightGrayValue
      {
         get
         {
            return _lightLightGrayValue;
         }
         set
         {
            _lightLightGrayValue = value;
         }
      }
      public float DarkGrayValue
      {
         get
         {
            return _darkGrayValue;
         }
         set
         {
            _darkGrayValue = value;
         }
      }
      public float DarkDarkGrayValue
      {
         get
         {
            return _darkDarkGrayValue;
         }
         set
         {
            _darkDarkGrayValue = value;
         }
      }
      public static Image LightenDarkenImage(Image dstImage, Image srcImage, DrawStyle drawStyle)
      {
         // If the dstImage has not been previosly define o
         // The dimensions of the images are different
         // let's create a new dstImage.

         if (dstImage == null || dstImage.Width != srcImage.Width
            || dstImage.Height != srcImage.Height)
         {
            dstImage = (Image)srcImage.Clone();
         }

         ImageAttributes attributes = new ImageAttributes();

         ColorMatrix colormatrix = new ColorMatrix();

         Graphics g = Graphics.FromImage(dstImage);

         switch (drawStyle)
         {
            // These styles return the source itself without drawing; any destination passed in,
            // and the clone made above, are left unchanged.
            case DrawStyle.UseImage:
            case DrawStyle.None:
               g.Dispose();
               attributes.Dispose();
               return srcImage;
            case DrawStyle.Light:
               colormatrix.Matrix00 = 1f;
               colormatrix.Matrix01 = _lightValue;
               colormatrix.Matrix02 = _lightValue;
               colormatrix.Matrix10 = _lightValue;
               colormatrix.Matrix11 = 1f;
               colormatrix.Matrix12 = _lightValue;
               colormatrix.Matrix20 = _lightValue;
               colormatrix.Matrix21 = _lightValue;
               colormatrix.Matrix22 = 1f;
               break;
            case DrawStyle.LightLight:
               colormatrix.Matrix00 = 1f;
               colormatrix.Matrix01 = _lightLightValue;
               colormatrix.Matrix02 = _lightLightValue;
               colormatrix.Matrix10 = _lightLightValue;
               colormatrix.Matrix11 = 1f;
               colormatrix.Matrix12 = _lightLightValue;
               colormatrix.Matrix20 = _lightLightValue;
               colormatrix.Matrix21 = _lightLightValue;
               colormatrix.Matrix22 = 1f;
               break;
            // With the default -0.15, the same pixel (0.5, 0.2, 0.2) becomes red 0.44 and green or
            // blue 0.095; results below zero are clamped to zero.
            case DrawStyle.Dark:
               colormatrix.Matrix00 = 1f;
               colormatrix.Matrix01 = _darkValue;
               colormatrix.Matrix02 = _darkValue;
               colormatrix.Matrix10 = _darkValue;
               colormatrix.Matrix11 = 1f;
               colormatrix.Matrix12 = _darkValue;
               colormatrix.Matrix20 = _darkValue;
               colormatrix.Matrix21 = _darkValue;
               colormatrix.Matrix22 = 1f;
               break;
            case DrawStyle.DarkDark:
               colormatrix.Matrix00 = 1f;
               colormatrix.Matrix01 = _darkDarkValue;
               colormatrix.Matrix02 = _darkDarkValue;
               colormatrix.Matrix10 = _darkDarkValue;
               colormatrix.Matrix11 = 1f;
               colormatrix.Matrix12 = _darkDarkValue;
               colormatrix.Matrix20 = _darkDarkValue;
               colormatrix.Matrix21 = _darkDarkValue;
               colormatrix.Matrix22 = 1f;
               break;
            // Every output channel becomes half the sum of the inputs, so (0.5, 0.2, 0.2) turns
            // into the gray 0.45 and bright colors saturate toward white.
            case DrawStyle.Gray:
               colormatrix.Matrix00 = .5f;
               colormatrix.Matrix01 = .5f;
               colormatrix.Matrix02 = .5f;
               colormatrix.Matrix10 = .5f;
               colormatrix.Matrix11 = .5f;
               colormatrix.Matrix12 = .5f;
               colormatrix.Matrix20 = .5f;
               colormatrix.Matrix21 = .5f;
               colormatrix.Matrix22 = .5f;
               break;
            case DrawStyle.DarkGray:
               colormatrix.Matrix00 = _darkGrayValue;
               colormatrix.Matrix01 = _darkGrayValue;
               colormatrix.Matrix02 = _darkGrayValue;
               colormatrix.Matrix10 = _darkGrayValue;
               colormatrix.Matrix11 = _darkGrayValue;
               colormatrix.Matrix12 = _darkGrayValue;
               colormatrix.Matrix20 = _darkGrayValue;
               colormatrix.Matrix21 = _darkGrayValue;
               colormatrix.Matrix22 = _darkGrayValue;
               break;
            // Red input weighs 0.6 and green and blue 0.7 in every output channel, so (0.5, 0.2,
            // 0.2) becomes the gray 0.3 + 0.14 + 0.14 = 0.58.
            case DrawStyle.LightGray:
               colormatrix.Matrix00 = .6f;
               colormatrix.Matrix01 = .6f;
               colormatrix.Matrix02 = .6f;
               colormatrix.Matrix10 = .7f;
               colormatrix.Matrix11 = .7f;
               colormatrix.Matrix12 = .7f;
               colormatrix.Matrix20 = .7f;
               colormatrix.Matrix21 = .7f;
               colormatrix.Matrix22 = .7f;
               break;
            case DrawStyle.DarkDarkGray:
               colormatrix.Matrix00 = _darkDarkGrayValue;
               colormatrix.Matrix01 = _darkDarkGrayValue;
               colormatrix.Matrix02 = _darkDarkGrayValue;
               colormatrix.Matrix10 = _darkDarkGrayValue;
               colormatrix.Matrix11 = _darkDarkGrayValue;
               colormatrix.Matrix12 = _darkDarkGrayValue;
               colormatrix.Matrix20 = _darkDarkGrayValue;
               colormatrix.Matrix21 = _darkDarkGrayValue;
               colormatrix.Matrix22 = _darkDarkGrayValue;
               break;
            case DrawStyle.LightLightGray:
               colormatrix.Matrix00 = _lightLightGrayValue;
               colormatrix.Matrix01 = _lightLightGrayValue;
               colormatrix.Matrix02 = _lightLightGrayValue;
               colormatrix.Matrix10 = _lightLightGrayValue;
               colormatrix.Matrix11 = _lightLightGrayValue;
               colormatrix.Matrix12 = _lightLightGrayValue;
               colormatrix.Matrix20 = _lightLightGrayValue;
               colormatrix.Matrix21 = _lightLightGrayValue;
               colormatrix.Matrix22 = _lightLightGrayValue;
               break;
         }
         attributes.SetColorMatrix(colormatrix);
            
         // Source and destination rectangles are the same size at the origin, so the image is
         // recolored without scaling.
         g.DrawImage(srcImage, 
            new Rectangle(0, 0, srcImage.Width, srcImage.Height), 
            0, 0, srcImage.Width, srcImage.Height, GraphicsUnit.Pixel, 
            attributes);
         g.Dispose();
         attributes.Dispose();
         return dstImage;
      }
   }
}
