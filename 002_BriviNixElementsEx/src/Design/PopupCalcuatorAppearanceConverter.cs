/*
 * Makes a PopupCalculatorAppearance expandable in the property grid by listing the public
 * properties of that type, filtered by the attributes the grid passes in, so each color and
 * setting can be edited on its own.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design;

namespace BriviNix.ElementsEx.Design
{
   using BriviNix.ElementsEx.Design;
   
   internal class PopupCalcuatorAppearanceConverter : TypeConverter
   {
      public override bool GetPropertiesSupported(ITypeDescriptorContext context)
      {
         return true;
      }
      public override PropertyDescriptorCollection GetProperties(ITypeDescriptorContext context, 
         object value, Attribute[] attributes)
      {
         PropertyDescriptorCollection pdc = 
            TypeDescriptor.GetProperties(typeof(PopupCalculatorAppearance), attributes);

         return pdc;
      }
   }
}
