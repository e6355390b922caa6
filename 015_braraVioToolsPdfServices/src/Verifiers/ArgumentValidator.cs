/*
 * Checks value-name pairs, each inner array holding a value then its parameter name; a null value
 * or empty ToString throws ArgumentNullException with that name, else returns true.
 */
using braraVio.Tools.Pdf.Contracts.Services.Verifiers;

namespace braraVio.Tools.Pdf.Services.Verifiers;

internal class ArgumentValidator : IArgumentValidator
{
	bool IArgumentValidator.ValidateArguments(params object[][] args)
	{
		for (var i = 0; i < args.GetUpperBound(dimension: 0) + 1; i++)
		{
			if (args[i][0] == null || string.IsNullOrEmpty(value: args[i][0].ToString()))
			{
				throw new ArgumentNullException(paramName: args[i][1].ToString(), message: "The parameter is null or empty!");
			}
		}

		return true;
	}
}
