/*
 * Keeps the larger of the current row's value and the running maximum, skipping DBNull on either
 * side and comparing through the source value's IComparable.
 */
using System;

namespace Telerik.Reporting.Data
{
    /// <summary>
    /// Class representing the Max aggregate function
    /// </summary>
    class MaxFunction : AggregateFunctionBase
    {

        protected override object OnEvaluate(object srcValue, object destValue, int rowCount)
        {
            // A new group row starts at DBNull, so the first non-null value becomes the maximum.
            if (srcValue is DBNull)
                return destValue;
            if (destValue is DBNull)
                return srcValue;
            if (((IComparable)srcValue).CompareTo(destValue) > 0)
                return srcValue;
            else
                return destValue;
        }
    }
}
