/*
 * Holds the scroll items of a NitroScroll as a typed list over an ArrayList, with the designer's
 * editor attached through the Editor attribute. The typed members reject null, and the IList
 * members also check the type before delegating to them, so Add and Insert accept only non-null
 * ScrollItem objects. The IList members otherwise forward to the typed ones, so both views share
 * one backing list.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Security.Permissions;
using System.Web.UI;
using MelbeTia.ServerControls.Design;

namespace MelbeTia.ServerControls
{
	[
	PersistChildren(false),
	Editor(typeof(ScrollItemCollectionEditor), typeof(System.Drawing.Design.UITypeEditor))
	]
	public class ScrollItemCollection : IList
    {
        private ArrayList _scrollItems;
        
        /// <summary>
        /// Internal, so only code in this assembly, such as the Items getter, creates collections.
        /// </summary>
        internal ScrollItemCollection()
        {
            _scrollItems = new ArrayList();
        }
            
        /// <summary>
        /// Read-only typed access; replacing an item goes through the IList indexer, whose cast
        /// throws for anything that is not a ScrollItem.
        /// </summary>
        public ScrollItem this[int index]
        {
            get
            {
                return (ScrollItem)_scrollItems[index];
            }
        }
        
        object IList.this[int index]
        {
            get
            {
                return _scrollItems[index];
            }
            set
            {
                _scrollItems[index] = (ScrollItem)value;
            }
        }

		/// <summary>
		/// Returns the new item's index, which is the count minus one after appending.
		/// </summary>
		public int Add(ScrollItem item)
		{
			if (item == null)
				throw new ArgumentNullException("item");
			
			_scrollItems.Add(item);
			return _scrollItems.Count - 1;
		}

		public int Add(string text)
        {
            return Add(new ScrollItem(text));
        }

        public void Clear()
        {
            _scrollItems.Clear();
        }

		/// <summary>
		/// Null is reported as absent rather than rejected, unlike IndexOf and Remove, which throw.
		/// </summary>
		public bool Contains(ScrollItem item)
		{
			if (item == null)
				return false;
			return _scrollItems.Contains(item);
		}
		
		public int IndexOf(ScrollItem item)
		{
			if (item == null)
				throw new ArgumentNullException("item");
			return _scrollItems.IndexOf(item);
		}
		
		public void Insert(int index, ScrollItem item)
		{
			if (item == null)
				throw new ArgumentNullException("item");

			_scrollItems.Insert(index, item);
		}
		

		public void RemoveAt(int index)
		{
			_scrollItems.RemoveAt(index);
		}

		/// <summary>
		/// Removing an item that is not in the list does nothing; a present item is removed at its
		/// first index.
		/// </summary>
		public void Remove(ScrollItem item)
		{
			if (item == null)
				throw new ArgumentNullException("item");

			int index = IndexOf(item);
			if (index >= 0)
				RemoveAt(index);
		}

		public IEnumerator GetEnumerator()
		{
			return _scrollItems.GetEnumerator();
		}

		[Browsable(false),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)
		]
		public int Count
		{
			get
			{
				return _scrollItems.Count;
			}
		}
		
		public void CopyTo(Array array, int index)
		{
			_scrollItems.CopyTo(array, index);
		}

		[Browsable(false),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)
		]
		public bool IsSynchronized
		{
			get
			{
				return false;
			}
		}

		/// <summary>
		/// The collection itself serves as the lock object, while IsSynchronized reports no
		/// built-in locking.
		/// </summary>
		[Browsable(false),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)
		]
		public object SyncRoot
		{
			get
			{
				return this;
			}
		}

		bool IList.IsFixedSize
		{
			get
			{
				return false;
			}
		}

		bool IList.IsReadOnly
		{
			get
			{
				return false;
			}
		}

		/// <summary>
		/// Null is checked before the type, so null gives ArgumentNullException and a wrong type
		/// gives ArgumentException.
		/// </summary>
		int IList.Add(object item)
		{
			if (item == null)
				throw new ArgumentNullException("item");

			if (!(item is ScrollItem))
				throw new ArgumentException("item must be a ScrollItem");
			
			return Add((ScrollItem)item);
		}

		void IList.Clear()
		{
			Clear();
		}

		/// <summary>
		/// The as cast turns a non-ScrollItem into null, which Contains reports as absent instead
		/// of throwing.
		/// </summary>
		bool IList.Contains(object item)
		{
			return Contains(item as ScrollItem);
		}
		
		int IList.IndexOf(object item)
		{
			if (item == null)
				throw new ArgumentNullException("item");

			if (!(item is ScrollItem))
				throw new ArgumentException("item must be a ScrollItem");

			return IndexOf((ScrollItem)item);
		}
		
		void IList.Insert(int index, object item)
		{
			if (item == null)
				throw new ArgumentNullException("item");

			if (!(item is ScrollItem))
				throw new ArgumentException("item must be a ScrollItem");

			Insert(index, (ScrollItem)item);
		}

		void IList.Remove(object item)
		{
			if (item == null)
				throw new ArgumentNullException("item");

			if (!(item is ScrollItem))
				throw new ArgumentException("item must be a ScrollItem");

			Remove((ScrollItem)item);
		}

		void IList.RemoveAt(int index)
		{
			RemoveAt(index);
		}

	}
}
