/*
 * Combines two specifications so that both must hold. Build writes the left operand's query, then
 * an AND, then the right operand's query. IsSatisfiedBy checks the left operand first and skips
 * the right one when the left fails.
 */
using System;

namespace braraVio.AddOns.TaskManager.Model.Specifications
{
    public class AndTaskSpecification : CompositeTaskSpecification
    {
        #region Public members

        public CompositeTaskSpecification Left { get; private set; }

        public CompositeTaskSpecification Right { get; private set; }

        public AndTaskSpecification(CompositeTaskSpecification left, CompositeTaskSpecification right)
        {
            // Both operands are required because Build and both IsSatisfiedBy overloads call them
            // without null checks.
            if (left == null) throw new ArgumentNullException(nameof(left));
            if (right == null) throw new ArgumentNullException(nameof(right));

            Left = left;
            Right = right;
        }

        public override void Build(IQueryBuilder builder)
        {
            Left.Build(builder);
            builder.AddAnd();
            Right.Build(builder);
        }
        public override bool IsSatisfiedBy(ITask task)
        {
            return Left.IsSatisfiedBy(task) && Right.IsSatisfiedBy(task);
        }

        public override bool IsSatisfiedBy(IAlarm alarm)
        {
            return Left.IsSatisfiedBy(alarm) && Right.IsSatisfiedBy(alarm);
        }
        #endregion
    }
}
