using System;

namespace Telerik.Reporting.Data
{
    /// <summary>
    /// Class representing the Sum aggregate function
    /// </summary>
    class SumFunction : AggregateFunctionBase
    {
        /// <summary>
        /// DBNull values are skipped. The sum is kept as a decimal and stored in the type of the
        /// source column.
        /// </summary>
        protected override object OnEvaluate(object srcValue, object destValue, int rowCount)
        {
            if (srcValue is DBNull)
                return destValue;
            if (destValue is DBNull)
                return srcValue;
            decimal sum = Convert.ToDecimal(destValue) + Convert.ToDecimal(srcValue);
            return Convert.ChangeType(sum, srcValue.GetType());
        }
    }
}
