/*
 * Holds grid rows, each owning a MatrixCellCollection, plus a typed list of rows with the same
 * add, search and validation behaviour as the cell list.
 */
using System;

namespace Telerik.Reporting.HtmlRendering
{
	public class MatrixRow
	{
		MatrixCellCollection cells;

		public MatrixRow()
		{
		}

		public MatrixCellCollection Cells
		{
			// Created on first read; assigning null only makes the next read create a fresh empty
			// collection, so this getter never returns null.
			get 
			{
				if ( null == this.cells ) 
					this.cells = new MatrixCellCollection();

				return this.cells;
			}
			set{ this.cells = value; }
		}
	}

	public class MatrixRowCollection : System.Collections.CollectionBase
	{
		public MatrixRowCollection()
		{}

		public MatrixRow this[ int index ]
		{
			get{ return ( MatrixRow ) this.List[ index ]; }
			set{ this.List[ index ] = value; }
		}

		public int Add(MatrixRow matrixRow)
		{
			return this.List.Add(matrixRow);
		}

		public void AddRange(MatrixRow[] matrixRows)
		{
			if (null==matrixRows)
				return ;

			foreach(MatrixRow matrixRow in matrixRows)
				this.Add(matrixRow);
		}

		public void Insert(int index, MatrixRow matrixRow)
		{
			this.List.Insert(index, matrixRow);
		}

		public void Remove(MatrixRow matrixRow)
		{
			this.List.Remove(matrixRow);
		}

		public bool Contains(MatrixRow matrixRow)
		{
			return this.List.Contains(matrixRow);
		}

		public int IndexOf(MatrixRow matrixRow)
		{
			return this.List.IndexOf(matrixRow);
		}	

		/// <summary>
		/// Rejects anything but a MatrixRow on insert or set by throwing ArgumentException.
		/// </summary>
		protected override void OnValidate(object value)
		{
			if (!(value is MatrixRow))
				throw new ArgumentException("Value is not a MatrixRow");

			base.OnValidate (value);
		}

		/// <summary>
		/// Returns the first row, in list order, whose runtime type is type or a subclass of it,
		/// else null.
		/// </summary>
		public MatrixRow FindItem(Type type)
		{
			MatrixRow result = null;
			for (int i = 0; i < this.Count; i++)
			{
				result = this[i];

				Type foundType = result.GetType();
				if (foundType == type || foundType.IsSubclassOf(type))
					return result;
			}

			return null;
		}

		/// <summary>
		/// Collects all matching rows in order into an array of exactly that size, empty when
		/// nothing matches.
		/// </summary>
		public MatrixRow[] FindItems(Type type)
		{
			System.Collections.ArrayList foundRows = new System.Collections.ArrayList();

			MatrixRow result = null;
			for (int i = 0; i < this.Count; i++)
			{
				result = this[i];

				Type foundType = result.GetType();
				if (foundType == type || foundType.IsSubclassOf(type))
					foundRows.Add(result);
			}

			MatrixRow[] matrixRows = new MatrixRow[foundRows.Count];
			foundRows.CopyTo(matrixRows);

			return matrixRows;
		}
	}

}
