// ReSharper disable CheckNamespace
namespace braraVio.Tools.Pdf.Library.Installers
// ReSharper restore CheckNamespace
{
    #region Using Directives

    using DependencyInversion.Container;
    using DependencyInversion.Registration;

    using Contracts.Library.Embed;

    using Library.Embed;

    #endregion

    /// <summary>
    /// Registers two embedding services, a PdfInserter and a PdfEmbed, each created once and keyed
    /// by its interface's name.
    /// </summary>
    public class EmbedInstaller : IBraraVioInstaller
    {
        #region Public Methods and Operators

        void IBraraVioInstaller.Install(IBraraVioContainer container)
        {
            // PdfInserter has no fields, so one shared instance carries no state between calls.
            IPdfInserter inserter = new PdfInserter();

            container.Register(inserter,
                               nameof(IPdfInserter));

            IPdfEmbed embed = new PdfEmbed();
            container.Register(embed, nameof(IPdfEmbed));
        }

        #endregion
    }
}
