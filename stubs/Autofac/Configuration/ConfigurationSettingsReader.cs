// Stand-in for Autofac.Configuration's ConfigurationSettingsReader (the 3.x XML reader, not served):
// a module that registers the components and modules listed in the application configuration's
// "autofac" section:
//   <section name="autofac" type="Autofac.Configuration.SectionHandler, Autofac.Integration"/>
//   <autofac>
//     <components><component type="T, Asm" service="IT, Asm" instance-scope="single-instance"/></components>
//     <modules><module type="M, Asm"/></modules>
//   </autofac>
using System;
using System.Configuration;

namespace Autofac.Configuration
{
    public class ConfigurationSettingsReader : Module
    {
        private readonly string _sectionName;

        public ConfigurationSettingsReader()
            : this(SectionHandler.DefaultSectionName)
        {
        }

        public ConfigurationSettingsReader(string sectionName)
        {
            _sectionName = sectionName;
        }

        /// <summary>
        /// Only the type, service and instance-scope of each component are read. Parameters,
        /// properties, metadata and included files, which Autofac's reader applies, are not read.
        /// </summary>
        protected override void Load(ContainerBuilder builder)
        {
            var section = ConfigurationManager.GetSection(_sectionName) as SectionHandler
                          ?? throw new ConfigurationErrorsException($"The configuration section '{_sectionName}' is missing.");

            foreach (ComponentElement component in section.Components)
            {
                var registration = builder.RegisterType(LoadType(component.Type));
                if (!string.IsNullOrEmpty(component.Service))
                    registration.As(LoadType(component.Service));
                switch (component.InstanceScope)
                {
                    case "single-instance":
                        registration.SingleInstance();
                        break;
                    case "per-lifetime-scope":
                        registration.InstancePerLifetimeScope();
                        break;
                    case "per-request":
                        registration.InstancePerRequest();
                        break;
                }
            }

            foreach (ModuleElement module in section.Modules)
                builder.RegisterModule((Core.IModule)Activator.CreateInstance(LoadType(module.Type)));
        }

        private static Type LoadType(string typeName) =>
            Type.GetType(typeName, true) ?? throw new ConfigurationErrorsException($"The type '{typeName}' could not be found.");
    }
}
