/*
 * Typed list of ReportPage objects; its indexer returns null for any out-of-range index instead of
 * throwing, but the setter still throws.
 */
using System;
using System.Collections;

namespace Telerik.Reporting.HtmlRendering
{
	/// <summary>
	/// Collection of ReportPage objects. 
	/// </summary>
	internal class ReportPageCollection : System.Collections.CollectionBase
	{
		public int Add(ReportPage page)
		{
			return this.List.Add(page);
		}
		
		public ReportPage this[ int index ]
		{
			get
			{
				if ( index <= -1 || index >= this.List.Count )
					return null;

				return (ReportPage)this.List[ index ];
			}
			set{ this.List[ index ] = value; }
		}	
	}
}
