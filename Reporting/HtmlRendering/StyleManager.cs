using System.Collections.Specialized;

namespace Telerik.Reporting.HtmlRendering
{
	/// <summary>
	/// This class creates the css classes and styles based on the needed style, height and width  
	/// </summary>
	internal class StyleManager
	{
		/// <summary>
		/// Maps CSS style text to a generated class name; identical style text shares one class.
		/// </summary>
		private StringDictionary styles =  new StringDictionary();
		private int count = 0;

		public void Clear ()
		{
			this.styles.Clear();
			this.count = 0;
		}

		/// <summary>
		/// Returns CSS class according to specified css style
		/// </summary>
		/// <param name="style">The css style</param>
		/// <returns>If specified css style is present in the style dictionary returns it CSS class, else create a the css class name and returns it</returns>
		public string GetClassName(string style)
		{
			string result = string.Empty;

			// The first new style gets "s0", the next "s1"; Clear restarts numbering at "s0".
			if (this.styles[style] == null)
			{
				result = "s" + this.count++;
				this.styles[style] = result;
			}
			else
			{
				result = this.styles[style];
			}

			return result;
		}

		/// <summary>
		/// Returns StringDictionary with CSS styles and their CSS classes
		/// </summary>		
		public StringDictionary Styles
		{
			get{ return this.styles;}
		}
	}
}
