using System;

namespace Telerik.Reporting.Data
{
    /// <summary>
    /// A helper class that, when inherited, provides basic functionality for the internal aggregate functions
    /// like SUM, LAST, MAX, MIN, COUNT, etc.
    /// </summary>
    internal abstract class AggregateFunctionBase : IAggregateFunction
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="AggregateFunctionBase"/> class.
        /// </summary>
        protected AggregateFunctionBase()
            : this(null)
        {

        }

        /// <summary>
        /// Initializes a new instance of the <see cref="AggregateFunctionBase"/> class.
        /// </summary>
        /// <param name="returnType">Type of the return.</param>
        protected AggregateFunctionBase(Type returnType)
        {
            // A null return type makes the grouping table give the aggregate column the type of
            // its source column.
            this.returnType = returnType;
        }

        /// <summary>
        /// Evaluates the result of applying the current aggregate function.
        /// </summary>
        /// <param name="srcValue">The value of the current source row.</param>
        /// <param name="destValue">The value of the current destination row.</param>
        /// <param name="rowCount">The total number of source rows in the group.</param>
        /// <returns>A new value for the aggregate destination column.</returns>
        object IAggregateFunction.Evaluate(object srcValue, object destValue, int rowCount)
        {
            // Validation always runs first, so a derived class can throw on bad input before
            // OnEvaluate sees it.
            OnValidate(srcValue, destValue, rowCount);
            return OnEvaluate(srcValue, destValue, rowCount);
        }

        private Type returnType;
        Type IAggregateFunction.ReturnType
        {
            get
            {
                return returnType;
            }
        }

        /// <summary>
        /// Does nothing by default; override it to reject arguments by throwing.
        /// </summary>
        protected virtual void OnValidate(object srcValue, object destValue, int rowCount)
        {
        }

        /// <summary>
        /// Returns the group's new running value. rowCount is 1 on a group's first row, which tells
        /// a fresh group from a continuing one.
        /// </summary>
        protected abstract object OnEvaluate(object srcValue, object destValue, int rowCount);
    }
}
