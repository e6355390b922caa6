using Autofac;

using braraVio.Data.Contracts;
using braraVio.Licensing.Contracts;

namespace braraVio.Licensing.Shared
{
	/// <summary>
	/// This class implements the dependency injection binders to match interfaces with corresponding concrete implementations.
	/// </summary>
	public class IoCModule : Module
	{
		/// <summary>
		/// Register all your concrete implementations to their 'base' classes or interfaces with this method.
		/// </summary>
		protected override void Load(ContainerBuilder builder)
		{
			builder.RegisterType<LicensingContextBase>().AsSelf().As<ILicensingContextBase>();
			builder.RegisterType<SecurityReference>().As<IContextReference>();
			builder.RegisterType<LicenseUser>().As<ILicenseUser>();
			builder.RegisterType<LicenseBase>().As<ILicense>();
			builder.RegisterType<Session>().As<ISession>();
			builder.RegisterType<SessionSubscriber>().As<ISessionSubscriber>();
		}
	}
}
