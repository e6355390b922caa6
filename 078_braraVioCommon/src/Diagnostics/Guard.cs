using System;

using braraVio.Common.Properties;

namespace braraVio.Common.Diagnostics
{
    /// <summary>
    /// Each guard returns its argument unchanged when it passes, so a check and an assignment can
    /// share one expression, e.g. `_x = x.ArgumentNotNull(nameof(x))`.
    /// </summary>
    public static class Guard
    {
        /// <summary>
        /// Ensures the argument is not null.
        /// </summary>
        /// <typeparam name="T">The type of the argument.</typeparam>
        /// <param name="self">The argument.</param>
        /// <param name="name">The name of the argument.</param>
        /// <returns>The argument if not null.</returns>
        /// <exception cref="System.ArgumentNullException">If the argument is null.</exception>
        public static T ArgumentNotNull<T>(this T self, string name)
        {
            // For a non-nullable value type T this comparison is always false, so the guard always
            // passes. A Nullable<T> without a value is treated as null.
            if (self == null)
            {
                throw new ArgumentNullException(string.Format(Resources.Exception_ArgumentMustNotBeNullForExpected, name,
                                                              typeof (T).FullName));
            }

            return self;
        }

        /// <summary>
        /// Ensures the string argument is not null or empty.
        /// </summary>
        /// <param name="self">The argument.</param>
        /// <param name="name">The name of the argument.</param>
        /// <returns>The argument if not null or empty.</returns>
        /// <exception cref="System.ArgumentNullException">If the argument is null or empty.</exception>
        public static string ArgumentNotNull(this string self, string name)
        {
            // When the argument's static type is string, C# picks this overload over the generic
            // one. So string arguments are also rejected when empty, and the message still names
            // System.String.
            if (string.IsNullOrEmpty(self))
            {
                throw new ArgumentNullException(string.Format(Resources.Exception_ArgumentMustNotBeNullForExpected, name,
                                                              typeof (string).FullName));
            }

            return self;
        }

        /// <summary>
        /// Ensures the argument is of the expected type.
        /// </summary>
        /// <typeparam name="T">The expected type of the argument.</typeparam>
        /// <param name="self">The argument.</param>
        /// <returns>The argument if is of the expected type.</returns>
        /// <exception cref="InvalidCastException">If the argument is not of the expected type.</exception>
        public static T ArgumentIsOfType<T>(this object self)
        {
            // A null argument never matches `is T`, so it always fails this check.
            if (self is T)
            {
                return (T)self;
            }

            // The message names the expected type first, then the actual runtime type.
            throw new InvalidCastException(string.Format(Resources.Exception_InvalidTypeInsteadOf, typeof (T).FullName,
                                                         self == null ? null : self.GetType().FullName));
        }

        /// <summary>
        /// Ensures the argument is in range.
        /// </summary>
        /// <typeparam name="T">The type of the argument.</typeparam>
        /// <param name="self">The argument.</param>
        /// <param name="minValue">The minimum value.</param>
        /// <param name="message">The error message.</param>
        /// <returns>The argument if in range.</returns>
        /// <exception cref="InvalidCastException">If the argument doesn't implement <see cref="IComparable"/>.</exception>
        /// <exception cref="ArgumentOutOfRangeException">If the is not within the specified range.</exception>
        public static T ArgumentIsInRange<T>(this T self, T minValue, string message = null)
        {
            // The type check runs before any comparison. A T that does not implement the
            // non-generic IComparable is rejected even when the value would be in range.
            if (!(typeof (IComparable)).IsAssignableFrom(typeof (T)))
            {
                throw new InvalidCastException(
                    string.Format(Resources.Exception_InvalidCastWithType, typeof (T).FullName));
            }

            // A null or empty message falls back to the default resource text. Either way the
            // message is used as a format string, with the argument as {0}.
            if (string.IsNullOrEmpty(message))
            {
                message = Resources.Exception_OutOfRangeWithValue;
            }

            // Only the lower bound is checked, inclusively. With minValue 0, the value 0 passes
            // and -1 throws.
            if ((self as IComparable).CompareTo(minValue) < 0)
            {
                throw new ArgumentOutOfRangeException(
                    string.Format(message, self));
            }

            return self;
        }

        /// <summary>
        /// Ensures the argument is in range.
        /// </summary>
        /// <typeparam name="T">The type of the argument.</typeparam>
        /// <param name="self">The argument.</param>
        /// <param name="minValue">The minimum value.</param>
        /// <param name="maxValue">The maximum value.</param>
        /// <param name="message">The error message.</param>
        /// <returns>The argument if in range.</returns>
        /// <exception cref="InvalidCastException">If the argument doesn't implement <see cref="IComparable"/>.</exception>
        /// <exception cref="ArgumentOutOfRangeException">If the is not within the specified range.</exception>
        public static T ArgumentIsInRange<T>(this T self, T minValue, T maxValue, string message = null)
        {
            if (!(typeof(IComparable)).IsAssignableFrom(typeof(T)))
            {
                throw new InvalidCastException(
                    string.Format(Resources.Exception_InvalidCastWithType, typeof(T).FullName));
            }

            if (string.IsNullOrEmpty(message))
            {
                message = Resources.Exception_OutOfRangeWithValue;
            }

            // Both bounds are inclusive. With bounds 1 and 5, both 1 and 5 pass, while 0 and 6
            // throw.
            if ((self as IComparable).CompareTo(minValue) < 0 || (self as IComparable).CompareTo(maxValue) > 0)
            {
                throw new ArgumentOutOfRangeException(
                    string.Format(message, self));
            }

            return self;
        }

        /// <summary>
        /// Ensures the argument is in range.
        /// </summary>
        /// <typeparam name="T">The type of the argument.</typeparam>
        /// <param name="self">The argument.</param>
        /// <param name="minValue">The minimum value.</param>
        /// <param name="maxValue">The maximum value.</param>
        /// <returns>The argument if in range.</returns>
        /// <exception cref="InvalidCastException">If the argument doesn't implement <see cref="IComparable"/>.</exception>
        /// <exception cref="ArgumentOutOfRangeException">If the is not within the specified range.</exception>
        public static T ArgumentIsInRangeExclusive<T>(this T self, T minValue, T maxValue)
        {
            if (!(typeof (IComparable)).IsAssignableFrom(typeof (T)))
            {
                throw new InvalidCastException(
                    string.Format(Resources.Exception_InvalidCastWithType, typeof (T).FullName));
            }

            // Both bounds are exclusive. With bounds 1 and 5, only 2 through 4 pass for integers,
            // and the bounds themselves throw.
            if ((self as IComparable).CompareTo(minValue) <= 0 ||
                (self as IComparable).CompareTo(maxValue) >= 0)
            {
                throw new ArgumentOutOfRangeException(
                    string.Format(Resources.Exception_OutOfRangeWithValue, self));
            }

            return self;
        }

        /// <summary>
        /// Ensures the argument is in range.
        /// </summary>
        /// <typeparam name="T">The type of the argument.</typeparam>
        /// <param name="self">The argument.</param>
        /// <param name="minValue">The minimum value.</param>
        /// <param name="maxValue">The maximum value.</param>
        /// <param name="message">The error message.</param>
        /// <returns>The argument if in range.</returns>
        /// <exception cref="InvalidCastException">If the argument doesn't implement <see cref="IComparable"/>.</exception>
        /// <exception cref="ArgumentOutOfRangeException">If the is not within the specified range.</exception>
        public static T ArgumentIsInRangeExclusive<T>(this T self, T minValue, T maxValue, string message)
        {
            // The same type rule applies as in the inclusive overloads.
            if (!(typeof (IComparable)).IsAssignableFrom(typeof (T)))
            {
                throw new InvalidCastException(
                    string.Format(Resources.Exception_InvalidCastWithType, typeof (T).FullName));
            }

            // Unlike the inclusive overloads, this one has no default-message fallback. The given
            // message is always passed to string.Format, with the argument as {0}.
            if ((self as IComparable).CompareTo(minValue) <= 0 || (self as IComparable).CompareTo(maxValue) >= 0)
            {
                throw new ArgumentOutOfRangeException(
                    string.Format(message, self));
            }

            return self;
        }
    }
}
