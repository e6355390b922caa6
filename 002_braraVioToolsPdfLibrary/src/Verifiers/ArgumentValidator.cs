/*
 * Checks pairs of [value, parameter name] and throws ArgumentNullException, naming the parameter,
 * when a value is null or prints as empty. It never returns false.
 */
namespace braraVio.Tools.Pdf.Library.Verifiers
{
    using Contracts.Library.Verifiers;

    using System;

    #region Using Directives

    #endregion

    internal class ArgumentValidator : IArgumentValidator
    {
        #region Public Methods and Operators

        public bool ValidateArguments(params object[][] args)
        {
            for (int i = 0; i < args.GetUpperBound(0) + 1; i++)
            {
                // For example, the pair ["", "source"] throws with ParamName "source".
                if (args[i][0] == null || string.IsNullOrEmpty(args[i][0].ToString()))
                {
                    throw new ArgumentNullException(args[i][1].ToString(), "The parameter is null or empty!");
                }
            }

            return true;
        }

        #endregion
    }
}
