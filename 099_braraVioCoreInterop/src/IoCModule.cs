using Autofac;
using braraVio.Core.Interop.Contracts;
using braraVio.Core.Parser.Contracts;

namespace braraVio.Core.Interop
{
    /// <summary>
    /// Provides registration services
    /// </summary>
    /// <seealso cref="Autofac.Module" />
    public class IoCModule : Module
    {
        /// <inheritdoc />
        /// <summary>
        /// Override to add registrations to the container.
        /// </summary>
        /// <remarks>
        /// Note that the ContainerBuilder parameter is unique to this module.
        /// </remarks>
        /// <param name="builder">The builder through which components can be
        /// registered.</param>
        protected override void Load(ContainerBuilder builder)
        {
            base.Load(builder);

            // With no lifetime stated, Autofac creates a new instance for each resolve.
            builder.RegisterType<DataServerProxy>().As<ILegacyDataServer>().AsSelf();
            builder.RegisterType<DatabaseProxy>().As<ILegacyDatabase>().AsSelf();
            builder.RegisterType<DataApplicationProxy>().As<ILegacyApplication>().AsSelf();
            // The parser is reached through the data server's open database. The LegacyDatabase
            // getter throws when no database is open.
            builder.Register(c => c.Resolve<ILegacyDataServer>()?.LegacyDatabase?.Parser).As<IParser>();

            // DatabaseProxy.Parser resolves this with positional parameters: the engine parser
            // first, then the scope.
            builder.RegisterType<ParserProxy>().As<ILegacyParser>();
            builder.RegisterType<ParserRequestProxy>().As<IParserRequest>();
        }
    }
}
