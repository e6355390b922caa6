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
    /// Registers a single PdfExtractor under the key "IPdfExtractor", the string that nameof
    /// yields.
    /// </summary>
    public class ExtractInstaller : IBraraVioInstaller
    {
        #region Public Methods and Operators

        void IBraraVioInstaller.Install(IBraraVioContainer container)
        {
            // The extractor is created once here. Because it has no fields, sharing that one
            // instance across callers keeps no state between calls.
            IPdfExtractor extractor = new PdfExtractor();

            container.Register(extractor,
                               nameof(IPdfExtractor));
        }

        #endregion
    }
}
