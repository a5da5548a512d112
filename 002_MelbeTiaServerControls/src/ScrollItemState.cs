/*
 * Holds a single text value that ScrollItemConverter turns into a string and back, letting the
 * state be saved and restored as invariant-culture text.
 */
using System;
using System.ComponentModel;
using System.Globalization;

namespace MelbeTia.ServerControls
{
	[TypeConverter(typeof(ScrollItemConverter))]
	
	public class ScrollItemState
	{
		private string _text;

		public ScrollItemState() : this(string.Empty)
		{
		}
        
		/// <summary>
		/// Unlike the Text setter this accepts null, which IsEmpty treats like an empty string.
		/// </summary>
		public ScrollItemState(string text) 
		{
			_text = text;
		}
        
		public bool IsEmpty
		{
			get
			{
				if ((_text == null) || (_text.Length == 0))
				{
					return true;
				}
				return false;
			}
		}
        
		[
		NotifyParentProperty(true),
		DefaultValue(typeof(string), "")
		]
		public string Text
		{
			get
			{
					return _text;
			}
			set 
			{
				if (value == null) 
				{
					throw new ArgumentNullException("value");
				}
				_text = value;
			}
		}
        
		public void LoadFromString(string value)
		{
			// An empty string is an empty state and clears the text.
			if (value.Length != 0)
			{
				// Non-empty input goes through the registered converter with the invariant
				// culture, and only the resulting text is kept.
				ScrollItemState state = (ScrollItemState)TypeDescriptor.GetConverter(typeof(ScrollItemState)).ConvertFromInvariantString(null, value);
				_text = state.Text;
			}
			else
			{
				_text = string.Empty;
			}
		}
			
		public string SaveToString() 
		{
			 // An empty state saves as an empty string, which LoadFromString maps back to empty
			 // text.
			 return TypeDescriptor.GetConverter(typeof(ScrollItemState)).ConvertToInvariantString(this);
		}
	        
		public override string ToString() 
		{
			return ToString(CultureInfo.InvariantCulture);
		}

		public virtual string ToString(CultureInfo culture) 
		{
			return TypeDescriptor.GetConverter(GetType()).ConvertToString(null, culture, this);
		}

	}
}
