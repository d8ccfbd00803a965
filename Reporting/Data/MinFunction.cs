using System;

namespace Telerik.Reporting.Data
{
    /// <summary>
    /// Class representing the Min aggregate function
    /// </summary>
    class MinFunction : AggregateFunctionBase
    {
        /// <summary>
        /// DBNull on either side is skipped, as in MaxFunction.
        /// </summary>
        protected override object OnEvaluate(object srcValue, object destValue, int rowCount)
        {
            if (srcValue is DBNull)
                return destValue;
            if (destValue is DBNull)
                return srcValue;
            if (((IComparable)srcValue).CompareTo(destValue) < 0)
                return srcValue;
            else
                return destValue;
        }
    }
}
