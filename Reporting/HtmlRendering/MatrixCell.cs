/*
 * Models rectangular cells of a layout grid and a typed list to hold them. A cell keeps an integer
 * location and size, row and column spans, a render flag and an optional report item. Bottom and
 * Right are derived from location plus size, and setting them resizes the cell rather than moving
 * it. MatrixCellCollection accepts only MatrixCell values and can search them by runtime type.
 */
using System;
using System.Drawing;

using Telerik.Reporting.Drawing;

namespace Telerik.Reporting.HtmlRendering
{
	public class MatrixCell
	{
		private MatrixRow parent;
		private ReportItem reportItem;
		Point location;
		Size size;
		int colspan;
		int rowspan;
		bool render;

		/// <summary>
		/// Cells built this way start visible, with single spans and no report item.
		/// </summary>
		public MatrixCell( MatrixRow parent, Point location, Size size )
		{
			this.parent = parent;
			this.location = location;
			this.size = size;
			this.render = true;
			this.rowspan = 1;
			this.colspan = 1;
		}

		
		/// <summary>
		/// Sets only the report item: parent is null, location and size are empty, both spans are 0
		/// and Render is false until assigned.
		/// </summary>
		public MatrixCell( ReportItem reportItem )
		{
			this.reportItem = reportItem;
		}

		

		public MatrixRow Parent
		{
			get{ return this.parent; }
		}

		public Point Location
		{
			get{ return this.location; }
			set{ this.location = value;}
		}

		public Size Size
		{
			get{ return this.size; }
			set{ this.size = value; }
		}

		public bool Render
		{
			get{ return this.render; }
			set{ this.render = value; }
		}

		public int Colspan
		{
			get{ return this.colspan; }
			set{ this.colspan = value; }
		}

		public int Rowspan
		{
			get{ return this.rowspan; }
			set{ this.rowspan = value; }
		}

		public int Top 
		{
			get{ return this.location.Y; }
			set{ this.location.Y = value; }
		}

		public int Left
		{
			get{ return this.location.X; }
			set{ this.location.X = value; }
		}

		public int Bottom 
		{
			get{ return this.location.Y + this.size.Height; }
			// Top stays fixed and Height changes by the difference; e.g. Top 10, Height 20 (Bottom
			// 30) set to 45 gives Height 35.
			set
			{ 
				int oldBottom = this.Bottom;
				this.size.Height += value - oldBottom ; 
			}
		}

		public int Right 
		{
			get{ return this.location.X + this.size.Width; }
			// Left stays fixed and Width changes by the difference, as with Bottom.
			set
			{ 
				int oldRight = this.Right;
				this.size.Width += value - oldRight; 
			}
		}

		public int Width
		{
			get{ return this.size.Width; }
			set{ this.size.Width = value; }
		}

		public int Height
		{
			get{ return this.size.Height; }
			set{ this.size.Height = value; }
		}

		public Point Center 
		{
			// Integer division truncates: Left 0, Width 5 gives X 2.
			get {return new Point(this.Left + this.Width/2, this.Top + this.Height/2);}
		}

		public ReportItem ReportItem
		{
			get { return this.reportItem; }
			set { this.reportItem = value; }
		}

		public override string ToString()
		{
			return "{X=" + this.Left + ",Y=" + this.Top +
				",Width=" + this.Width +
				",Height=" + this.Height + "}";
		}
	}

	public class MatrixCellCollection : System.Collections.CollectionBase
	{
		public MatrixCellCollection()
		{}

		
		public MatrixCell this[ int index ]
		{
			get{ return ( MatrixCell ) this.List[ index ]; }
			set{ this.List[ index ] = value; }
		}

		public int Add(MatrixCell matrixCell)
		{
			return this.List.Add(matrixCell);
		}

		
		public void AddRange(MatrixCell[] matrixCells)
		{
			if (null==matrixCells)
				return ;

			foreach(MatrixCell matrixCell in matrixCells)
				this.Add(matrixCell);
		}

		public void Insert(int index, MatrixCell matrixCell)
		{
			this.List.Insert(index, matrixCell);
		}

		public void Remove(MatrixCell matrixCell)
		{
			this.List.Remove(matrixCell);
		}

		public bool Contains(MatrixCell matrixCell)
		{
			return this.List.Contains(matrixCell);
		}

		public int IndexOf(MatrixCell matrixCell)
		{
			return this.List.IndexOf(matrixCell);
		}	

		protected override void OnValidate(object value)
		{
			// Runs for every insert and set through List, so only MatrixCell instances or
			// subclasses can enter.
			if (!(value is MatrixCell))
				throw new ArgumentException("Value is not a MatrixCell");

			base.OnValidate (value);
		}

		/// <summary>
		/// Returns the first cell, in list order, whose runtime type equals type or derives from
		/// it, or null when none match.
		/// </summary>
		public MatrixCell FindItem(Type type)
		{
			MatrixCell result = null;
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
		/// Uses the same match rule as FindItem but collects every match in order; the result is an
		/// empty array when none match.
		/// </summary>
		public MatrixCell[] FindItems(Type type)
		{
			System.Collections.ArrayList foundCells = new System.Collections.ArrayList();

			MatrixCell result = null;
			for (int i = 0; i < this.Count; i++)
			{
				result = this[i];

				Type foundType = result.GetType();
				if (foundType == type || foundType.IsSubclassOf(type))
					foundCells.Add(result);
			}

			MatrixCell[] matrixCells = new MatrixCell[foundCells.Count];
			foundCells.CopyTo(matrixCells);

			return matrixCells;
		}
	}
}
