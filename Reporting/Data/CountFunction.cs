namespace Telerik.Reporting.Data
{
    /// <summary>
    /// Class representing the Count aggregate function
    /// </summary>
    internal class CountFunction : AggregateFunctionBase
    {
        internal CountFunction()
            : base(typeof(int))
        {
        }

        /// <summary>
        /// The row's position within its group, so after the group's last row the column holds the
        /// group size.
        /// </summary>
        protected override object OnEvaluate(object srcValue, object destValue, int rowCount)
        {
            return rowCount;
        }
    }
}
