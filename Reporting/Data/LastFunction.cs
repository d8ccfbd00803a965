namespace Telerik.Reporting.Data
{
    /// <summary>
    /// Class representing the Last aggregate function
    /// </summary>
    class LastFunction : AggregateFunctionBase
    {
        /// <summary>
        /// Overwrites the value on every row, so the group keeps its last row's value in sort
        /// order.
        /// </summary>
        protected override object OnEvaluate(object srcValue, object destValue, int rowCount)
        {
            return srcValue;
        }
    }
}
