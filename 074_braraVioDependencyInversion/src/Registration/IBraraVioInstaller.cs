/*
 * An installer is given the container and registers its components on it.
 */
using braraVio.DependencyInversion.Container;

namespace braraVio.DependencyInversion.Registration
{
    public interface IBraraVioInstaller
    {
        void Install(IBraraVioContainer container);
    }
}
