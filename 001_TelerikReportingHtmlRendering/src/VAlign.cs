namespace Telerik.Reporting.HtmlRendering
{
	/// <summary>
	/// Values start at 1, so the default 0 is not a member.
	/// </summary>
	public enum VAlign
	{
		top = 1,
		middle,
		bottom,
		baseline
	}
}
