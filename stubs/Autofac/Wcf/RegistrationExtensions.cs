// Stand-in for Autofac.Wcf's registration extension UseWcfSafeRelease (not served): a WCF channel or
// host that Autofac made is closed when its lifetime scope ends, and aborted when it is faulted or
// closing fails, instead of being disposed (Dispose of a faulted channel throws).
using System.ServiceModel;
using Autofac.Builder;

namespace Autofac.Integration.Wcf
{
    public static class RegistrationExtensions
    {
        public static IRegistrationBuilder<TLimit, TActivatorData, TRegistrationStyle> UseWcfSafeRelease<TLimit, TActivatorData, TRegistrationStyle>(
            this IRegistrationBuilder<TLimit, TActivatorData, TRegistrationStyle> registration)
        {
            return registration.OnRelease(instance =>
            {
                if (!(instance is ICommunicationObject communicationObject))
                    return;
                try
                {
                    if (communicationObject.State == CommunicationState.Faulted)
                        communicationObject.Abort();
                    else
                        communicationObject.Close();
                }
                catch (CommunicationException)
                {
                    communicationObject.Abort();
                }
                catch (System.TimeoutException)
                {
                    communicationObject.Abort();
                }
            });
        }
    }
}
