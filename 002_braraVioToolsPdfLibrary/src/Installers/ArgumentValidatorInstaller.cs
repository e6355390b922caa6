// ReSharper disable CheckNamespace
namespace braraVio.Tools.Pdf.Library.Installers
// ReSharper restore CheckNamespace
{
    #region Using Directives

    using DependencyInversion.Container;
    using DependencyInversion.Registration;

    using Contracts.Library.Embed;

    using Library.Embed;

    using Contracts.Library.Verifiers;

    using Library.Verifiers;

    using Contracts.Library.Extract;

    using Library.Extract;

    #endregion

    /// <summary>
    /// Registers one ArgumentValidator, created at install time, under the key "IArgumentValidator"
    /// produced by nameof.
    /// </summary>
    public class ArgumentValidatorInstaller : IBraraVioInstaller
    {
        #region Public Methods and Operators

        void IBraraVioInstaller.Install(IBraraVioContainer container)
        {
            // ArgumentValidator has no fields, so every caller resolving this single instance
            // shares no state. The variable is typed as the interface, so only the contract is
            // exposed.
            IArgumentValidator validator = new ArgumentValidator();

            container.Register(validator,
                               nameof(IArgumentValidator));
        }

        #endregion
    }
}
