using System;

namespace Talvato.GridCtrl
{
	/// <summary>
	/// Typed wrapper over CollectionBase. Every add, insert, set and remove goes through
	/// OnValidate, so the list only ever holds instances whose exact type is CCell.
	/// </summary>
	public class CCellCollection : System.Collections.CollectionBase
	{
		public	CCell this[int index]
		{
			get
			{
				// An index outside 0..Count-1 throws ArgumentOutOfRangeException. The cast cannot
				// fail because OnValidate has already checked the type.
				return (CCell) List[index];
			}
			set
			{
				List[index] = value;
			}
		}

		///// <summary>
		///// Adds the specified <see cref="CCell" /> to the collection.
		///// </summary>
		///// <param name="value">An <see cref="CCell" /> to be added to the collection.</param>
		///// <returns>The zero-based index of the new <see cref="CCell" />.</returns>
		public int Add( CCell value )
		{
			return List.Add( value );
		}

		///// <summary>
		///// Retrieves the index of a specified <see cref="CCell" />.
		///// </summary>
		///// <param name="value">An <see cref="CCell" /> to retrieve the index of.</param>
		///// <returns>The zero-based index of the specified <see cref="CCell" />. If
		///// the object is not found, the return value is -1.</returns>
		public int IndexOf (CCell value)
		{
			return List.IndexOf (value);
		}

		///// <summary>
		///// Inserts an <see cref="CCell" /> into the collection at the specified position.
		///// </summary>
		///// <param name="index">The zero-based index number at which <i>value</i> should be inserted.</param>
		///// <param name="value">An <see cref="CCell" /> to insert.</param>
		///// <remarks>Elements that follow the insertion point move down to accommodate the new
		///// <see cref="CCell" />. This method is an <b>O(n)</b> operation, where <b>n</b> equals <b>Count</b>.</remarks>
		public void Insert(int index, CCell value)
		{
			List.Insert (index, value);
		}

		///// <summary>
		///// Removes the first occurrence of the specified <see cref="CCell" />
		///// from the collection.
		///// </summary>
		///// <param name="value">An <see cref="CCell" /> to remove.</param>
		///// <remarks><b>Contains</b> is used internally to locate <i>value</i>.
		///// If multiple instances of value are present, the first one encountered is removed.
		///// This method is an <b>O(n)</b> operation, where <b>n</b> equals
		///// <see cref="CollectionBase.Count" />.</remarks>
		public void Remove(CCell value)
		{
			// CollectionBase throws ArgumentException if value is not in the list, so callers
			// should check Contains first.
			List.Remove (value);
		}

		///// <summary>
		///// Determines whether a specified <see cref="CCell" /> is in the collection.
		///// </summary>
		///// <param name="value">The <see cref="CCell" /> to check for.</param>
		///// <returns><b>true</b> if <i>value</i> is found in the collection; otherwise, <b>false</b>.</returns>
		public bool Contains (CCell value)
		{
			return List.Contains (value);
		}

		/// <summary>
		/// These hooks are left empty on purpose, so inserts, removes and sets do no extra
		/// bookkeeping.
		/// </summary>
		protected override void OnInsert(int index, Object value)
		{
		}

		protected override void OnRemove(int index, Object value)
		{
		}

		protected override void OnSet(int index, Object oldValue, Object newValue)
		{
		}

		protected override void OnValidate(Object value)  //validate
		{
			// The type check is exact, so a subclass of CCell is rejected as well. A null value
			// fails on GetType with NullReferenceException, not ArgumentException.
			if (value.GetType () != typeof(CCell))
				throw new ArgumentException( "value must be of type CCell.", "value");
		}
    }
}
