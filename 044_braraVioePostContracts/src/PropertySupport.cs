using braraVio.ePost.Contracts.Properties;
using System;
using System.Linq.Expressions;
using System.Reflection;

namespace braraVio.ePost.Contracts
{
    /// <summary>
    /// Both overloads look only at the outermost member, so () =&gt; A.B.C yields "C".
    /// </summary>
    public static class PropertySupport
    {
        /// <summary>
        /// Extracts the name of the property from a parameterless
        /// property expression.
        /// </summary>
        /// <typeparam name="T">The type of the property.</typeparam>
        /// <param name="propertyExpression">The property expression, e.g.
        /// <c>() => <i>Type</i>.<i>StaticProperty</i></c></param>
        /// <returns>The name of the property.</returns>
        /// <exception cref="ArgumentNullException">
        /// The <paramref name="propertyExpression"/> is <see langword="null"/>.
        /// </exception>
        /// <exception cref="ArgumentException">
        /// When the <paramref name="propertyExpression"/> is not a property access expression.
        /// </exception>
        public static string ExtractPropertyName<T>(
            Expression<Func<T>> propertyExpression)
        {
            if (propertyExpression == null)
            {
                throw new ArgumentNullException(nameof(propertyExpression));
            }

            // A body that is not a member access fails here, e.g. () => Count.ToString(), which is
            // a method call.
            var memberExpression = propertyExpression.Body as MemberExpression;
            if (memberExpression == null)
            {
                throw new ArgumentException(
                    Resources.NotMemberAccessExpression,
                    nameof(propertyExpression));
            }

            // Fields also produce a MemberExpression; this check rejects them.
            if (!(memberExpression.Member is PropertyInfo property))
            {
                throw new ArgumentException(
                    Resources.ExpressionNotProperty, nameof(propertyExpression));
            }

            // The declaring type is not checked, so () => other.Prop yields "Prop" just as () =>
            // Prop does.
            return memberExpression.Member.Name;
        }

        /// <summary>
        /// Extracts the name of the property from a property expression.
        /// </summary>
        /// <typeparam name="T">The declaring type.</typeparam>
        /// <typeparam name="TReturn">The return type of the property.</typeparam>
        /// <param name="propertyExpression">The property expression, e.g.
        /// <c>() => this.<i>Property</i></c></param>
        /// <returns>The name of the property.</returns>
        /// <exception cref="ArgumentNullException">
        /// The <paramref name="propertyExpression"/> is <see langword="null"/>.
        /// </exception>
        /// <exception cref="ArgumentException">
        /// When the <paramref name="propertyExpression"/> is not a property access expression.
        /// </exception>
        public static string ExtractPropertyName<T, TReturn>(
            Expression<Func<T, TReturn>> propertyExpression)
        {
            if (propertyExpression == null)
            {
                throw new ArgumentNullException(nameof(propertyExpression));
            }

            // With TReturn as object, x => x.Count on an int property is wrapped in a Convert node
            // and fails here.
            var memberExpression = propertyExpression.Body as MemberExpression;
            if (memberExpression == null)
            {
                throw new ArgumentException(
                    Resources.NotMemberAccessExpression,
                    nameof(propertyExpression));
            }

            // Rejects field access, as in the single-argument overload.
            if (!(memberExpression.Member is PropertyInfo property))
            {
                throw new ArgumentException(
                    Resources.ExpressionNotProperty, nameof(propertyExpression));
            }

            return memberExpression.Member.Name;
        }
    }
}
