using System;
using System.ComponentModel.DataAnnotations.Schema;
using braraVio.Metadata.Contracts;

// ReSharper disable once CheckNamespace
namespace braraVio.Metadata.Entity
{
    /// <summary>
    /// Base class for named entities holding an expression value.
    ///
    /// NOTE: Implements interface IExpression
    /// </summary>
    /// <inheritdoc cref="TitledEntity" />
    public abstract class ExpressionWithModificationInfo : TitledEntity, IExpression
    {
        private string _expression;

        #region Implementation of IExpression

        /// <summary>
        /// String value of the expression.
        /// </summary>
        public string Expression
        {
            get => _expression;
            // SetPropertyValue is used so expression edits take part in the base class's change
            // tracking.
            set => SetPropertyValue(ref _expression, value);
        }
        #endregion

        protected ExpressionWithModificationInfo() { }

        protected ExpressionWithModificationInfo(Guid objectId) : base(objectId) { }
    }
}
