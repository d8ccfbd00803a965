using System;

namespace Telerik.Reporting.Data
{
    /// <summary>
    /// Folds the rows of a group into one value, one row at a time.
    /// </summary>
    internal interface IAggregateFunction
    {
        object Evaluate(object srcValue, object destValue, int rowCount);

        /// <summary>
        /// The type of the result, or null for the type of the source column.
        /// </summary>
        Type ReturnType { get; }
    }
}
