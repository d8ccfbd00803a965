namespace Telerik.Reporting.Data
{
    /// <summary>
    /// Class representing the First aggregate function
    /// </summary>
    class FirstFunction : AggregateFunctionBase
    {
        /// <summary>
        /// rowCount is 1 only on a group's first row; later rows keep the stored value.
        /// </summary>
        protected override object OnEvaluate(object srcValue, object destValue, int rowCount)
        {
            if (1 == rowCount)
            {
                return srcValue;
            }

            return destValue;
        }
    }
}
