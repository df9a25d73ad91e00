/*
 * Gives the property grid a fixed drop-down of display mode names, built from the ModeName of each
 * LedDisplayMode stored as a value in LedLabel.DisplayModes. Because the list is exclusive, only
 * names in it can be chosen.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Collections;

namespace BriviNix.ElementsEx.Design
{
   using BriviNix.ElementsEx.Design;

   internal class LedDisplayModeConverter : TypeConverter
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
         ArrayList Modes = new ArrayList(LedLabel.DisplayModes.Count);
         foreach (DictionaryEntry de in LedLabel.DisplayModes)
         {
            LedDisplayMode ldm = (LedDisplayMode)de.Value;
            Modes.Add(ldm.ModeName);
         }
         return new StandardValuesCollection(Modes);
      }
   }
}
