/*
 * Registers the metadata components with an Autofac container builder. The metadata context is
 * exposed under three interfaces. A data context is built from a supplied connection string, or
 * from the metadata context's own. A cache is shared per lifetime scope, and entity and collection
 * types are exposed through their interfaces. Tenant gets its master tenant id filled in after
 * activation, and UserMark is built by a delegate that picks a constructor from the count and
 * types of the typed parameters.
 */
using System;
using System.Linq;
using Autofac;
using braraVio.Common.Cache;
using braraVio.Common.ComponentModel;
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.Entity;
using braraVio.Metadata.Configuration;
using braraVio.Metadata.Contracts;
using braraVio.Metadata.Entity;
using braraVio.Metadata.Public;
using braraVio.Metadata.Public.Model;
using TB.ComponentModel;

namespace braraVio.Metadata
{
    public class IoCModule : Module
    {
        protected override void Load(ContainerBuilder builder)
        {
            base.Load(builder);

            //Контекст данных в сторону участников решения метаданных

            builder.RegisterType<MetadataContext>()
                .As<ISharedMetadataContext>()
                .As<IMetadataContext>()
                .As<ILegacyMetadataContext>();

            // Factory for DataContext: a caller can pass a connection string, as in
            // Resolve<DataContext>(new TypedParameter(typeof(string), cs)), to get new
            // DataContext(cs); without one, the metadata context's connection string is used.
            builder.Register(
                       (c, parameters) =>
                       {
                           // Only parameters whose runtime type is exactly TypedParameter and
                           // whose declared type is string match; the first such one wins.
                           var p = parameters.FirstOrDefault(
                               param => param.GetType() == typeof(TypedParameter) && ((TypedParameter)param).Type == typeof(string));

                           // A string-typed parameter with a null value fails the is-string test
                           // and falls through to the default connection string.
                           if (p != null && ((TypedParameter)p).Value is string)
                               return new DataContext(((TypedParameter)p).Value as string);

                           // The fallback resolves IMetadataContext through the static
                           // ComponentFactory, not through the component context c.
                           return new DataContext(ComponentFactory.GetService<IMetadataContext>().ConnectionString);
                       })
                .AsSelf()
                .As<IOrgDataContext>();

            //Компоненты приложения
            builder.RegisterType<BraraVioCache>().AsSelf().As<IBraraVioCache>().InstancePerLifetimeScope();
            // Registrations without a lifetime setting use Autofac's default of a new instance per
            // resolve; only the cache above is shared within a lifetime scope.
            builder.RegisterType<CacheDescriptor>().As<ICacheDescriptor>();
            builder.RegisterType<MetadataFacade>().As<IMetadataFacade>();
            builder.RegisterType<AccessVector>().AsSelf().As<IAccessVector>();

            builder.RegisterType<BinaryObject>().AsSelf().As<IBinaryObject>();
            builder.RegisterType<BinaryObjects>().As<IBinaryObjects>();

            builder.RegisterType<CustomFunction>().AsSelf().As<ICustomFunction>();
            builder.RegisterType<CustomFunctions>().As<ICustomFunctions>();

            builder.RegisterType<FieldDescriptor>().AsSelf().As<IFieldDescriptor>();
            builder.RegisterType<FieldDescriptors>().As<IFieldDescriptors>();

            builder.RegisterType<OrgImage>().AsSelf().As<IOrgImage>();

            builder.RegisterType<IndexDescriptor>().AsSelf().As<IIndexDescriptor>();
            builder.RegisterType<IndexDescriptors>().As<IIndexDescriptors>();

            builder.RegisterType<PersistedVariable>().AsSelf().As<IPersistedVariable>();
            // With NonContextConstructorFinder, Autofac considers only public constructors that
            // take no ContextBase parameter.
            builder.RegisterType<PersistedVariables>().FindConstructorsWith(new NonContextConstructorFinder()).As<IPersistedVariables>();

            // Properties are autowired even through circular dependencies,
            // PropertyConstructorSelector picks the constructor, and PreserveExistingDefaults
            // keeps any earlier registration of these services as the default.
            builder
                .RegisterType<braraVio.Data.Common.Entity.DataProperty>()
                .AsSelf()
                .As<IDataProperty>()
                .PropertiesAutowired(PropertyWiringOptions.AllowCircularDependencies)
                .UsingConstructor(new braraVio.Data.Common.Entity.PropertyConstructorSelector())
                .PreserveExistingDefaults()
                ;

            // One registration serves both IOrgDataProperties and IDataProperties requests.
            builder.RegisterType<OrgDataProperties>().AsSelf().As<IOrgDataProperties>().As<IDataProperties>();

            builder.RegisterType<RelationDescriptor>().AsSelf().As<IRelationDescriptor>();
            builder.RegisterType<RelationDescriptors>().As<IRelationDescriptors>();

            builder.RegisterType<SumExpression>().AsSelf().As<ISumExpression>();
            builder.RegisterType<braraVio.Metadata.Entity.SumExpressions>().As<ISumExpressions>();

            builder.RegisterType<TableDescriptor>().AsSelf().As<ITableDescriptor>();
            builder.RegisterType<TableDescriptors>().As<ITableDescriptors>();

            builder.RegisterType<Tenant>().AsSelf().As<ITenant>()
                .OnActivated(a => 
                {
                    // Runs after each Tenant is constructed, so resolving a Tenant requires
                    // ComponentFactory to supply an ILegacyMetadataContext with a master tenant.
                    a.Instance.MasterTenantObjectId = ComponentFactory.GetService<ILegacyMetadataContext>().MasterTenant.ObjectId;
                })
                ;

            builder.RegisterType<Tenants>().AsSelf().As<ITenants>();
            builder.RegisterType<TenantReference>().FindConstructorsWith(new NonContextConstructorFinder()).AsSelf().As<ITenantReference>();

            builder.RegisterType<TenantPermission>().FindConstructorsWith(new NonContextConstructorFinder()).AsSelf();
            builder.RegisterType<TenantPermissions>().FindConstructorsWith(new NonContextConstructorFinder()).As<IOrgTenantPermissions>();
            builder.RegisterType<PermissionTenants>().FindConstructorsWith(new NonContextConstructorFinder()).As<IPermissionTenants>();
            // Open generic registration: any closed TenantCollection<T> resolves as itself.
            builder.RegisterGeneric(typeof(TenantCollection<>));

            builder
                .Register(
                (c, p) =>
                {
                    if( p == null )
                        return new UserMark();

                    // Cast throws InvalidCastException if any parameter is not a TypedParameter,
                    // for example a NamedParameter.
                    var parameters = p.Cast<TypedParameter>().ToArray();
                    if( !parameters.Any() )
                        return new UserMark();
                    switch( parameters.Length )
                    {
                        case 0:
                            return new UserMark();
                        // A single parameter is converted to Guid with To<Guid>, whatever its
                        // declared type.
                        case 1:
                            return new UserMark(parameters[0].Value.To<Guid>());
                        // Order is decided by the first parameter's declared type: (Guid g, string
                        // s) gives UserMark(g, s); (string "x", Guid g) gives UserMark("x", g).
                        case 2:
                            if( parameters[0].Type == typeof(Guid) )
                                return new UserMark(parameters[0].Value.To<Guid>(), parameters[1].Value.To<string>());
                            return new UserMark(parameters[0].Value.To<string>(), parameters[1].Value.To<Guid>());
                        // Three or more parameters are rejected.
                        default:
                            throw new System.InvalidOperationException();
                    }
                }
                )
                .AsSelf().As<IUserMark>()
                ;

            builder.RegisterType<UserMarkEntry>().AsSelf();
            builder.RegisterType<UserMarkExpression>().AsSelf().As<IUserMarkExpression>();
            builder.RegisterType<UserMarkExpressions>().AsSelf().As<IUserMarkExpressions>();
            builder.RegisterType<UserMarks>().FindConstructorsWith(new NonContextConstructorFinder()).AsSelf().As<IUserMarks>();

            builder.RegisterType<MetadataSettings>().As<IMetadataSettings>();
        }

        /// <summary>
        /// Calls the protected Load on a fresh module instance, adding the same registrations to a
        /// builder without going through RegisterModule.
        /// </summary>
        public static void StaticLoad(ContainerBuilder builder)
        {
            (new IoCModule()).Load(builder);
        }
    }
}
