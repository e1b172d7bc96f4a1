using System;
using System.ComponentModel;
using System.ComponentModel.Design.Serialization;
using System.Drawing.Design;
using System.Reflection;

namespace SysaVo.ChartFX.Borders.Design
{
	/// <summary>
	/// Attribute used to store and display property descriptions.
	/// </summary>
	[AttributeUsage(AttributeTargets.Property)]
	public class SfxDescriptionAttribute : Base.SfxDescriptionBaseAttribute
	{
		static System.Collections.Specialized.StringDictionary	dictionary;
		/// <summary>
		/// Constructs the SfxDescriptionAttribute.
		/// </summary>
		/// <param name="s">The description.</param>
		public			SfxDescriptionAttribute(string s) : base(s) {}
		/// <summary>
		/// Gets or sets the dictionary containing descriptions for items.
		/// </summary>
		public override	System.Collections.Specialized.StringDictionary Dictionary
		{
			get { return dictionary; }
			set { dictionary = value; }
		}
	}

	/// <summary>
	/// Converts instances of a class to InstanceDescriptor.
	/// </summary>
	public sealed class InstanceDescriptorConverter : TypeConverter
	{
		/// <summary>
		/// Determines if this converter can convert an object to the 
		/// given destination type.
		/// </summary>
		/// <param name="context">Type context</param>
		/// <param name="destinationType">The type to which to add a converter.</param>
		/// <returns></returns>
		public override bool CanConvertTo(ITypeDescriptorContext context, Type destinationType)
		{
			if (destinationType == typeof(InstanceDescriptor))
				return true;
			return base.CanConvertTo(context, destinationType);
		}

		/// <summary>
		/// Converts the given value object to an instance of an InstanceDescriptor.
		/// </summary>
		/// <param name="context">Type context</param>
		/// <param name="culture">Culture that represents the current locale.</param>
		/// <param name="value">The object to convert.</param>
		/// <param name="destinationType">The type to which to convert an object.</param>
		/// <returns>An instance od an InstanceDescriptor </returns>
		public override object ConvertTo(ITypeDescriptorContext context, System.Globalization.CultureInfo culture, object value, Type destinationType)
		{
			if (destinationType == typeof(InstanceDescriptor))
			{
				return new InstanceDescriptor(value.GetType().GetConstructor(new Type[]
					{
					}), 
					new object[]
					{
					}, false);
			}
			return base.ConvertTo (context, culture, value, destinationType);
		}
	}
}
