/*
 * Lets the designer show and persist a LedSegment. The grid shows it as a summary line and expands
 * it into its own properties, and code serialization writes it as a call to the constructor taking
 * the size and style. Text typed into the grid is never parsed back, so the segment is changed
 * only through its sub-properties.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.ComponentModel.Design.Serialization;
using System.Reflection;
using System.Globalization;

namespace BriviNix.ElementsEx.Design
{
   using BriviNix.ElementsEx.Design;
   
   internal class LedSegmentConverter : TypeConverter
   {
      public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType)
      {
         if (sourceType == typeof(string))
         {
            return false;
         }
         return base.CanConvertFrom(context, sourceType);
      }
      public override bool CanConvertTo(ITypeDescriptorContext context, Type destinationType)
      {
         if (destinationType == typeof(string))
         {
            return true;
         }
         if (destinationType == typeof(InstanceDescriptor))
         {
            return true;
         }
         return base.CanConvertTo(context, destinationType);
      }
      public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
      {
         if (destinationType == typeof(string))
         {
            LedSegment ls = (LedSegment)value;
            // A segment with Size 4 shows as "size 4, " followed by its Style.
            return string.Format("size {0}, {1}", ls.Size, ls.Style);
         }
         if (destinationType == typeof(InstanceDescriptor))
         {
            LedSegment ls = (LedSegment)value;
            // LedSegment must keep a public constructor taking an int and then a string, or
            // GetConstructor returns null; the argument array below must follow that same order.
            ConstructorInfo ci =
               typeof(LedSegment).GetConstructor(
               new Type[] { typeof(int), typeof(string) });
            object[] args = new object[] { ls.Size, ls.Style };
            return new InstanceDescriptor(ci, args);
         }
         return base.ConvertTo(context, culture, value, destinationType);
      }

      public override bool GetPropertiesSupported(ITypeDescriptorContext context)
      {
         return true;
      }

      public override PropertyDescriptorCollection GetProperties(ITypeDescriptorContext context,
         object value, Attribute[] attributes)
      {
         PropertyDescriptorCollection pdc =
            TypeDescriptor.GetProperties(typeof(LedSegment), attributes);
         return pdc;
      }
   }
}
