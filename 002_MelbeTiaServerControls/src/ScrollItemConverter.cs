/*
 * Converts ScrollItemState to and from a string, both for design-time property grids and for the
 * state's own save and load methods. A state holds only text, so both directions carry that text
 * as it is, and empty states map to an empty string.
 */
using System;
using System.ComponentModel;
using System.Globalization;

namespace MelbeTia.ServerControls
{
	public class ScrollItemConverter : ExpandableObjectConverter
	{
		public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType) 
		{
			if (sourceType == typeof(string))
			{
				return true;
			}
			return base.CanConvertFrom(context, sourceType);
		}
		
		public override bool CanConvertTo(ITypeDescriptorContext context, Type destinationType) 
		{
			if (destinationType == typeof(string))
			{
				return true;
			}
			return base.CanConvertTo(context, destinationType);
		}
		
		public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value) 
		{
			// Both null and an empty string give an empty state rather than an error.
			if (value == null)
			{
				return new ScrollItemState();
			}
			if (value is string)
			{
				string text = (string)value;
				if (text.Length == 0)
				{
					return new ScrollItemState();
				}
				// The state has one field, so the whole string is its text, list separators included.
				TypeConverter stringConverter = TypeDescriptor.GetConverter(typeof(string));
				return new ScrollItemState(
					(string)stringConverter.ConvertFromString(context, culture, text));
			}
			return base.ConvertFrom(context, culture, value);
		}
		
		public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType) 
		{
			// Any non-null value that is not a ScrollItemState is rejected, whatever the
			// destination type.
			if ((value != null) && !(value is ScrollItemState))
			{
				throw new ArgumentException("Invalid ScrollItemState", "value");
			}
			if (destinationType == typeof(string))
			{
				if (value == null)
				{
					return string.Empty;
				}
				ScrollItemState state = (ScrollItemState)value;
				if (state.IsEmpty)
				{
					return string.Empty;
				}
				TypeConverter intConverter = TypeDescriptor.GetConverter(typeof(int));
				// Joining a one-element array returns that element alone, so the list separator
				// never appears in the result.
				return string.Join(culture.TextInfo.ListSeparator, new string[1] 
				{
					intConverter.ConvertToString(context, culture, state.Text)
				});
			}
			return base.ConvertTo(context, culture, value, destinationType);
		}

	}
}
