/*
 * Offers the property grid an exclusive drop-down of segment style names, taken from the StyleName
 * of each LedSegmentStyle stored as a value in LedLabel.SegmentStyles, so a style can only be
 * chosen from that list.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Collections;

namespace BriviNix.ElementsEx.Design
{
   using BriviNix.ElementsEx.Design;
   internal class LedSegmentStyleConverter : TypeConverter
   {
      public override bool GetStandardValuesSupported(ITypeDescriptorContext context)
      {
         return true;
      }

      public override bool GetStandardValuesExclusive(ITypeDescriptorContext context)
      {
         return true;
      }

      public override StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
      {
         ArrayList Styles = new ArrayList(LedLabel.SegmentStyles.Count);
         foreach (DictionaryEntry de in LedLabel.SegmentStyles)
         {
            LedSegmentStyle lss = (LedSegmentStyle)de.Value;
            Styles.Add(lss.StyleName);
         }
         return new StandardValuesCollection(Styles);
      }
   }
}
