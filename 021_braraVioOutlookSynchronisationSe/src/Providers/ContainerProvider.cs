/*
 * Holds a Castle Windsor container behind IContainerProvider, exported through MEF so composed
 * parts can import it.
 */
#region using

using Castle.Windsor;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Providers;
using System.ComponentModel.Composition;

#endregion

namespace braraVio.Outlook.Synchronisation.Services.Providers
{
  [Export(typeof(IContainerProvider))]
  internal class ContainerProvider : IContainerProvider
  {
    #region Properties

    /// <summary>
    /// Stays null until a caller assigns it, because nothing here creates or disposes the
    /// container.
    /// </summary>
    public IWindsorContainer Container
    { get; set; }
    #endregion
  }
}
