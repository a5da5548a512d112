/*
 * Makes the designer's collection editor create only ScrollItem objects when a new entry is added
 * to the list.
 */
using System;
using System.ComponentModel.Design;

namespace MelbeTia.ServerControls.Design
{
	public class ScrollItemCollectionEditor : CollectionEditor
	{
		public ScrollItemCollectionEditor(Type type)
			: base(type)
		{
		}

		protected override Type[] CreateNewItemTypes()
		{
			Type[] itemTypes = new Type[1];
			itemTypes[0] = typeof(MelbeTia.ServerControls.ScrollItem);
			return itemTypes;
		}
	}
}
