/*
 * Turns a lambda such as () => Obj.Prop or x => x.Prop into the name of the property it reads, so
 * the name need not be typed as a string. Both overloads apply the same checks.
 */
using System;
using System.Linq.Expressions;
using System.Reflection;
using braraVio.Outlook.Synchronisation.Common.Wrappers.Localization;

namespace braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.System
{
    /// <summary>
    /// Extension of the class of Expression&lt;TDelegate&gt; expression
    /// </summary>
    public static class SysExpression
    {
        #region Methods

        public static string ExtractPropertyName<T>(this Expression<Func<T>> propertyExpression)
        {
            if (propertyExpression == null)
            {
                throw new ArgumentNullException("propertyExpression");
            }

            // Only a body that is directly a member access passes. A value-type property returned
            // as object gets a conversion node as its body and is rejected here.
            var memberExpression = propertyExpression.Body as MemberExpression;
            if (memberExpression == null)
            {
                throw new ArgumentException(ResourcesDecoder.NotMemberAccessExpression, "propertyExpression");
            }

            // Fields pass the previous check but are rejected here. For a chain like () => a.B.C,
            // only the last name, "C", is returned.
            var property = memberExpression.Member as PropertyInfo;
            if (property == null)
            {
                throw new ArgumentException(ResourcesDecoder.ExpressionNotProperty, "propertyExpression");
            }

            return memberExpression.Member.Name;
        }

        public static string ExtractPropertyName<T,TReturn>(this Expression<Func<T,TReturn>> propertyExpression)
        {
            if (propertyExpression == null)
            {
                throw new ArgumentNullException("propertyExpression");
            }

            var memberExpression = propertyExpression.Body as MemberExpression;
            if (memberExpression == null)
            {
                throw new ArgumentException(ResourcesDecoder.NotMemberAccessExpression, "propertyExpression");
            }

            var property = memberExpression.Member as PropertyInfo;
            if (property == null)
            {
                throw new ArgumentException(ResourcesDecoder.ExpressionNotProperty, "propertyExpression");
            }

            return memberExpression.Member.Name;
        }
    }
    #endregion
}
