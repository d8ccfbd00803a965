using System.Collections.Generic;

namespace Telerik.Reporting.Data
{
    /// <summary>
    /// What GroupInfo reads of a group: how its rows are grouped, filtered and sorted, and the
    /// fields its header and footer show.
    /// </summary>
    public interface IGroup
    {
        List<GroupExpression> Grouping { get; }
        List<FilterExpression> Filters { get; }
        List<SortExpression> Sorting { get; }
        ICollection<string> GetDataFields();
    }
}
