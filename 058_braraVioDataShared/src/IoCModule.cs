/*
 * Registers the validators and DataProperty with Autofac, each under its contract interface and
 * under its own type, so either can be resolved. No lifetime is given, so Autofac's default
 * applies and each resolve creates a new instance.
 */
using Autofac;
using braraVio.Data.Contracts.Entity;
using braraVio.Data.Contracts.Validation;
using braraVio.Data.Shared.Validation;

namespace braraVio.Data.Shared
{
    public class IoCModule : Module
    {
        protected override void Load(ContainerBuilder builder)
        {
            builder.RegisterType<DateTimeValidator>().As<IDateTimeValidator>().AsSelf();
            builder.RegisterType<FloatRangeValidator>().As<IFloatRangeValidator>().AsSelf();
            builder.RegisterType<LengthValidator>().As<ILengthValidator>().AsSelf();
            builder.RegisterType<NotNullValidator>().As<INotNullValidator>().AsSelf();
            builder.RegisterType<NumericRangeValidator>().As<INumericRangeValidator>().AsSelf();
            builder.RegisterType<PatternValidator>().As<IPatternValidator>().AsSelf();
            builder.RegisterType<ReferenceValidator>().As<IReferenceValidator>().AsSelf();
            builder.RegisterType<DataProperty>().As<IDataProperty>().AsSelf();
        }
    }
}
