/*
 * Writes a text box's text as HTML, choosing the markup from its CanGrow and CanShrink flags. A
 * growing box goes into a one-cell table whose cell class fixes the width and breaks words. A
 * fixed box goes into divs sized to the box with hidden overflow. CSS classes come from
 * StyleAdapter through the context's StyleManager, so equal styles share one class name.
 */
namespace Telerik.Reporting.HtmlRendering
{
	using Telerik.Reporting.Drawing;

	/// <summary>
	/// Used to render objects of type TextBox
	/// </summary>
	internal class TextboxRenderer : HtmlItemRender
	{
		private string GetCellClass(TextBox textBox, StyleManager styleManager)
		{
			// A shrinking box gets width only (height -1 omits it) and no style, since its style
			// goes on an inner div; otherwise the cell carries the style, both sizes and overflow
			// auto.
			return textBox.CanShrink ?
				StyleAdapter.GetCssClass(null, textBox.Width.Pixels, -1, default(Overflow), WordWrap.breakWord, styleManager)
				:
				StyleAdapter.GetCssClass(textBox.Style, textBox.Width.Pixels, textBox.Height.Pixels, Overflow.auto, WordWrap.breakWord, styleManager);
		}

		protected override void Render(ReportItemBase item, HtmlRenderingContext context)
		{
			HtmlWriter htmlWriter = context.HtmlWriter;
			
			TextBox textBox = item as TextBox;

			if (textBox.CanGrow)
			{				
				htmlWriter.OpenTable(0, 0, 0);				
				htmlWriter.OpenRow();
				htmlWriter.OpenCell(string.Empty, GetCellClass(textBox, context.StyleManager));
				if (textBox.CanShrink)
				{
					htmlWriter.OpenDiv(string.Empty, StyleAdapter.GetCssClass(textBox.Style, context.StyleManager));
					htmlWriter.Write(textBox.Text);
					htmlWriter.CloseDiv();
				}
				else
				{
					htmlWriter.Write(textBox.Text);
				}            
				htmlWriter.CloseCell();
				htmlWriter.CloseRow();
				htmlWriter.CloseTable();
			}
			else
			{
				if (textBox.CanShrink)
				{
					// The outer div clips to the box's size; the inner div carries only the text
					// style.
					string outerDivClass = StyleAdapter.GetCssClass(
						null, 
						textBox.Width.Pixels, 
						textBox.Height.Pixels, 
						Overflow.hidden, 
						WordWrap.breakWord, 
						context.StyleManager);
					string innerDivClass = StyleAdapter.GetCssClass(textBox.Style, context.StyleManager);
					
					htmlWriter.OpenDiv(string.Empty, outerDivClass);								
                    htmlWriter.OpenDiv(string.Empty, innerDivClass);                
                    htmlWriter.Write(textBox.Text);
					htmlWriter.CloseDiv();
					htmlWriter.CloseDiv();
				}
				else
				{
					htmlWriter.OpenDiv(
						string.Empty,
						StyleAdapter.GetCssClass(
							textBox.Style, 
							textBox.Width.Pixels, 
							textBox.Height.Pixels, 
							Overflow.hidden, 
							WordWrap.breakWord, 
							context.StyleManager));
				
					htmlWriter.Write(textBox.Text);
					htmlWriter.CloseDiv();
				}
			}
		}
	}
}
