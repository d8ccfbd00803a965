namespace Telerik.Reporting.HtmlRendering
{
	/// <summary>
	/// None (0) writes no valign attribute; the other values start at 1.
	/// </summary>
	public enum VAlign
	{
		None = 0,
		top = 1,
		middle,
		bottom,
		baseline
	}
}
