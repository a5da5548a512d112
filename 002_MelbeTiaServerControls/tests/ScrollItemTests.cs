/*
 * Tests the item collection's argument checks and ordering, the text round trip of item state
 * through its string form and its type converter, and whether an unset FadeEndColor is serialized,
 * all without a web server.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Globalization;
using MelbeTia.ServerControls;
using Xunit;

public class ScrollItemTests
{
	[Fact]
	public void ListMembersRefuseNullAndOtherObjects()
	{
		IList list = new NitroScroll().Items;
		// Null must raise ArgumentNullException and any non-item object ArgumentException, for
		// each of the four members.
		foreach (object bad in new object[] { null, "text" })
		{
			Type expected = bad == null ? typeof(ArgumentNullException) : typeof(ArgumentException);
			Assert.Throws(expected, () => list.Add(bad));
			Assert.Throws(expected, () => list.IndexOf(bad));
			Assert.Throws(expected, () => list.Insert(0, bad));
			Assert.Throws(expected, () => list.Remove(bad));
		}
		// Contains is the one member that answers false for null rather than throwing.
		Assert.False(list.Contains(null));
		Assert.Equal(0, list.Count);
	}

	[Fact]
	public void InsertKeepsOrderAndRemovingAnAbsentItemDoesNothing()
	{
		ScrollItemCollection items = new NitroScroll().Items;
		ScrollItem a = new ScrollItem("a"), b = new ScrollItem("b"), c = new ScrollItem("c");
		items.Add(a);
		items.Add(c);
		items.Insert(1, b);
		// A fresh item with the same text as a is not found, so the collection still holds a, b
		// and c.
		items.Remove(new ScrollItem("a"));
		Assert.Equal(new[] { a, b, c }, new[] { items[0], items[1], items[2] });
		Assert.Equal(3, items.Count);
	}

	[Fact]
	public void StateConvertsToTextAndBack()
	{
		ScrollItemState state = new ScrollItemState();
		// Text containing a comma and a space must survive a save and load unchanged.
		state.LoadFromString(new ScrollItemState("news, today").SaveToString());
		Assert.Equal("news, today", state.Text);
		state.LoadFromString("");
		Assert.Equal("", state.Text);

		TypeConverter converter = new ScrollItemConverter();
		// An empty string converts to an empty state, and an empty state converts back to an empty
		// string.
		Assert.True(((ScrollItemState)converter.ConvertFrom(null, CultureInfo.InvariantCulture, "")).IsEmpty);
		Assert.Equal("", converter.ConvertTo(null, CultureInfo.InvariantCulture, new ScrollItemState(), typeof(string)));
		CultureInfo swedish = new CultureInfo("sv-SE");
		// The text is joined by the Swedish list separator, and under that culture it must come
		// back as one whole text.
		string listed = "a" + swedish.TextInfo.ListSeparator + "b";
		Assert.Equal(listed, ((ScrollItemState)converter.ConvertFrom(null, swedish, listed)).Text);
	}

	[Fact]
	public void UnsetFadeEndColorIsTheDeclaredDefault()
	{
		PropertyDescriptor endColor = TypeDescriptor.GetProperties(typeof(NitroScroll))["FadeEndColor"];
		NitroScroll scroll = new NitroScroll();
		// Reports false while the property is unset, and true once White has been assigned.
		Assert.False(endColor.ShouldSerializeValue(scroll));
		scroll.FadeEndColor = System.Drawing.Color.White;
		Assert.True(endColor.ShouldSerializeValue(scroll));
	}
}
