/*
 * Wires the service layer into an Autofac container: Load maps each interface to a factory lambda
 * that builds its concrete class. Every registration is SingleInstance, so each lambda runs at
 * most once per container, on first resolve, and all consumers then share that object.
 * Dependencies are resolved from the context when a lambda runs, so the order of registrations
 * within Load does not decide what gets built first.
 */
using Autofac;
using VelraBex.Infrastructure.Services;
using VelraBex.Services.Archive;
using System;
using VelraBex.Common;

namespace VelraBex.Services
{
    public class AutofacModule : Module
    {
        protected override void Load(ContainerBuilder builder)
        {
            // The logger is built once and handed to every service below that resolves ILogger
            // from the context.
            builder.Register<ILogger>(c => new EPLogger()).SingleInstance();
            builder.Register<IDpwsService>(c => new DpwsService(c.Resolve<ILogger>())).SingleInstance();
            builder.Register<IFtpService>(c => new SecuredFtpService()).SingleInstance();
            builder.Register<IVirtualInjectionP5Service>(c => new VirtualInjectionP5Service(c.Resolve<ILogger>())).SingleInstance();
            builder.Register<IConnectionService>(c => new ConnectionService(c.Resolve<IDpwsService>())).SingleInstance();
            builder.Register<DependencyRules.IDigitalInputDependencyRulesService>(c => new DependencyRules.DigitalInputDependencyRulesService()).SingleInstance();
            builder.Register<IArchiveIsagrafCreator>(c => new SevenZipArchiveIsagraf()).SingleInstance();
            builder.Register<Interfaces.IIsagrafCopyService>(c => new IsaGraf.IsaGrafCopyService()).SingleInstance();
            // The copy service comes from the static VelraBex.Common.IoC resolver here, not from
            // the context c.
            builder.Register<Interfaces.IDeviceService>(c => new DeviceService(c.Resolve<VelraBex.Infrastructure.Services.ILogger>(), VelraBex.Common.IoC.Resolve<Interfaces.IIsagrafCopyService>())).SingleInstance();
            builder.Register<Interfaces.IVisibilityRulesService>(c => new Domain.Comparison.Services.VisibilityRulesService(c.Resolve<VelraBex.Infrastructure.Services.ILogger>())).SingleInstance();
            builder.Register<Interfaces.IOperationDelayHidingService>(c => new Domain.Comparison.Services.OperationDelayHidingService(c.Resolve<VelraBex.Infrastructure.Services.ILogger>())).SingleInstance();
            builder.Register<Interfaces.IComparisonMatrixService>(c => new Domain.Comparison.Services.ComparisonMatrixService()).SingleInstance();
            // ComparisonService receives the shared instances of the three comparison services
            // registered just above.
            builder.Register<Interfaces.IComparisonService>(c => new Services.ComparisonService(c.Resolve<Interfaces.IVisibilityRulesService>(), c.Resolve<Interfaces.IOperationDelayHidingService>(), c.Resolve<Interfaces.IComparisonMatrixService>())).SingleInstance();
            builder.Register<Interfaces.ISynchronizationService>(c => new SynchronizationService(c.Resolve<VelraBex.Infrastructure.Services.ILogger>(), VelraBex.Common.IoC.Resolve<Interfaces.IIsagrafCopyService>())).SingleInstance();
        }
    }
}
