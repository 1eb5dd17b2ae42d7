/*
 * Holds the application's single Autofac container. RegisterContainer builds it at startup from
 * modules found in the entry assembly and the assemblies that assembly references, and Resolve
 * serves objects from it afterwards. Callers that resolve before registration get default(T)
 * instead of an exception.
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using Autofac;
using VelraBex.Infrastructure.Domain;

namespace VelraBex.Common
{
    public class IoC
    {
        private static IContainer _container;

        public static void RegisterContainer(IApplicationSettings applicationSettings)
        {
            Assembly assembly = EntryAssembly;

            // Only direct references of the entry assembly are loaded and scanned, plus the entry
            // assembly itself; modules in assemblies referenced further down the chain are not
            // registered.
            var assemblies = assembly.GetReferencedAssemblies().Select(AppDomain.CurrentDomain.Load)
                .Concat(new[] {assembly}).ToArray();

            var builder = new ContainerBuilder();
            builder.RegisterAssemblyModules(assemblies);
            builder.RegisterInstance(applicationSettings);
            // Calling RegisterContainer again builds a new container and replaces the reference to
            // the old one.
            _container = builder.Build();
        }

        private static Assembly callingAssembly;

        /// <summary>
        /// Cached after the first call. When there is no entry assembly, as under a test runner, it
        /// loads VelraBex.Tests.dll from the calling assembly's folder.
        /// </summary>
        public static Assembly EntryAssembly
        {
            get
            {
                if (callingAssembly == null)
                {
                    var assembly = Assembly.GetEntryAssembly();
                    if (assembly != null)
                    {
                        callingAssembly = assembly;
                    }
                    else
                    {
                        callingAssembly =
                            Assembly.LoadFile(Path.Combine(
                                Path.GetDirectoryName(Assembly.GetCallingAssembly().Location)!,
                                "VelraBex.Tests.dll"));
                    }
                }

                return callingAssembly;
            }
        }

        public static T Resolve<T>() => _container != null ? _container.Resolve<T>() : default(T);
    }
}
