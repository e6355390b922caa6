/*
 * Registers the design data types with Autofac: the data context, the provider and the layout
 * model classes. Each is registered under its interface and its own type, so code can resolve it
 * by interface and get the concrete class. GetLayoutVersion resolves an interface only to learn
 * its runtime entity type, and DesignElementFactory resolves elements with the object id as a
 * constructor argument.
 */
using braraVio.Common.ComponentModel;
using braraVio.Desktop.Design.Contracts;
using braraVio.Desktop.Design.Data.Model;
using Autofac;
using braraVio.Metadata.Contracts;

namespace braraVio.Desktop.Design.Data
   {
   public class IoCModule : Module
      {
      protected override void Load(ContainerBuilder builder)
         {
         // Each activated DesignDataContext gets the metadata context's connection string, read at
         // activation time. This is the same source DesignDataProvider uses when it constructs
         // contexts directly.
         builder
            .RegisterType<DesignDataContext>()
            .As<IDesignDataContext>()
            .AsSelf()
            .OnActivating(p => p.Instance.Database.Connection.ConnectionString = ComponentFactory.GetService<IMetadataContext>().ConnectionString);
         builder.RegisterType<DesignDataProvider>().As<IDesignDataProvider>().AsSelf();
         // These use Autofac's default instance-per-dependency lifetime, so every resolve creates
         // a fresh element.
         builder.RegisterType<ActionButton>().As<IActionButton>().AsSelf();
         builder.RegisterType<ActiveXElement>().As<IActiveXElement>().AsSelf();
         builder.RegisterType<Border>().As<IBorder>().AsSelf();
         builder.RegisterType<Checkbox>().As<ICheckBox>().AsSelf();
         builder.RegisterType<DateTimeSelector>().As<IDateTimeSelector>().AsSelf();
         builder.RegisterType<LayoutFrame>().As<ILayoutFrame>().AsSelf();
         builder.RegisterType<LayoutColumn>().As<ILayoutColumn>().AsSelf();
         builder.RegisterType<LayoutDocument>().As<ILayoutDocument>().AsSelf();
         builder.RegisterType<LayoutFont>().As<ILayoutFont>().AsSelf();
         builder.RegisterType<LayoutTabControl>().As<ITabControl>().AsSelf();
         builder.RegisterType<LayoutTabItem>().As<ITabItem>().AsSelf();
         builder.RegisterType<LayoutLabel>().As<ILayoutLabel>().AsSelf();
         builder.RegisterType<LayoutContainer>().As<ILayoutContainer>().AsSelf();
         builder.RegisterType<LookupList>().As<ILookupList>().AsSelf();
         builder.RegisterType<OptionsSelector>().As<IOptionsSelector>().AsSelf();
         builder.RegisterType<Symbol>().As<ISymbol>().AsSelf();
         builder.RegisterType<SymbolGroup>().As<ISymbolGroup>().AsSelf();
         // The map types are registered only as themselves, so they can be resolved by concrete
         // type alone.
         builder.RegisterType<SymbolGroupMap>().AsSelf();
         builder.RegisterType<Textbox>().As<IInputField>().AsSelf();
         builder.RegisterType<Workspace>().As<IWorkspace>().AsSelf();
         builder.RegisterType<WorkspaceColumn>().As<IWorkspaceColumn>().AsSelf();
         // This is fully qualified because this WorkspaceGroup comes from a namespace outside the
         // ones imported here.
         builder.RegisterType<braraVio.Design.Data.Model.WorkspaceGroup>().As<IWorkspaceGroup>().AsSelf();
         builder.RegisterType<WorkspaceGroupMap>().AsSelf();
         }
      }
   }
