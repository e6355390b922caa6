/*
 * Extracts a member name from a lambda such as () => obj.Prop or x => x.Prop. Both For overloads
 * pass the lambda body to GetMemberName, which peels Convert nodes until it reaches a member
 * access. A Convert node appears when a value-type member is boxed to fit the object return type,
 * so x => x.Count arrives as Convert(x.Count).
 */
using System;
using System.Linq.Expressions;

using log4net;

namespace braraVio.Common.ComponentModel;

/// <summary>
/// Deprecated. This class has been deprecated in version 2.3! Use the
/// <see cref="System.Runtime.CompilerServices.CallerMemberNameAttribute"/> attribute in the signature of the called method instead.
/// </summary>
[Obsolete(
    "This class has been deprecated in version 2.3! Use the "+
    "System.Runtime.CompilerServices.CallerMemberNameAttribute attribute in the "+
    "signature of the called method instead.")]
public static class PropertyName
{
    public static string For<T>(Expression<Func<T, object>> expression)
    {
        return GetMemberName(expression.Body);
    }

    public static string For(Expression<Func<object>> expression)
    {
        return GetMemberName(expression.Body);
    }

    private static string GetMemberName(Expression expression)
    {
        while (true)
        {
            if (expression is MemberExpression mexpr)
            {
                // Static members, whose Expression is null, and instance members give the same
                // result.
                if (mexpr.Expression != null)
                {
                    return mexpr.Member.Name;
                }
                else
                {
                    return mexpr.Member.Name;
                }
            }
            else if (expression is UnaryExpression uexpr)
            {
                // Unary nodes other than Convert, such as Negate, are rejected instead of
                // unwrapped.
                if (uexpr.NodeType != ExpressionType.Convert)
                    throw new InvalidOperationException($"Cannot interpret member from {expression}");

                expression = uexpr.Operand;
            }
            else
            {
                throw new InvalidOperationException($"Could not determine member from {expression}");
            }
        }
    }
}
