namespace braraVio.Tools.Pdf.Contracts.Services.Verifiers;

public interface IArgumentValidator
{
    /// <summary>Each entry is a pair of value and parameter name.</summary>
    bool ValidateArguments(params object[][] args);
}
