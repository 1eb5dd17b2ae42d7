/*
 * Static registry holding one instance per service type. A service is registered either by
 * implementation type, which is created on the spot, or as an existing instance. The first
 * registration for a type wins, and later ones are ignored. Consumers fetch services with Get, or
 * have marked properties filled by InjectService.
 */
using System;
using System.Collections.Generic;

namespace Studio.Infrastructure
{
    public static class ServicesManager
    {
        private readonly static Dictionary<Type, Object> services = new Dictionary<Type, Object>();

        public static void RegisterService(Type serviceInterface, Type serviceImplementation)
        {
            // Interfaces are matched by simple name, case-sensitively, so a class rather than an
            // interface, or a type that does not implement it, throws ArgumentException. An
            // exception from the implementation's constructor is swallowed and leaves the service
            // unregistered.
            if (serviceImplementation.GetInterface(serviceInterface.Name, false) != null)
            {
                try
                {
                    if (!services.ContainsKey(serviceInterface))
                    {
                        Object instance = Activator.CreateInstance(serviceImplementation);
                        services.Add(serviceInterface, instance);
                    }
                }
                catch (Exception) { }
            }
            else
               throw new ArgumentException("Object does not implement declared interface");
        }

        /// <summary>
        /// Same rules as the other overload, but the given instance is stored as it is.
        /// </summary>
        public static void RegisterService(Type serviceInterface, Object instance)
        {
            if (instance.GetType().GetInterface(serviceInterface.Name, false) != null)
            {
                try
                {
                    if (!services.ContainsKey(serviceInterface))
                    {
                        services.Add(serviceInterface, instance);
                    }
                }
                catch (Exception) { }
            }
            else
                throw new ArgumentException("Object does not implement declared interface");

        }

        public static void InjectService(Object obj)
        {
            System.Reflection.PropertyInfo[] properties = obj.GetType().GetProperties();
            foreach (System.Reflection.PropertyInfo propertyInfo in properties)
            {
                ServiceInjectionAttribute[] attributes =
                    propertyInfo.GetCustomAttributes(typeof(ServiceInjectionAttribute), true) as ServiceInjectionAttribute[];

                // Only public properties with exactly one ServiceInjection attribute whose service
                // type is registered are set; all other properties are left untouched.
                if (attributes != null &&
                    attributes.Length == 1 && 
                    services.ContainsKey(attributes[0].ServiceType))
                {
                    Object serviceInstance = services[attributes[0].ServiceType];
                    propertyInfo.SetValue(obj, serviceInstance, null);
                }
            }
        }

        public static TService Get<TService>()
        {
            // Returns null for an unregistered reference type.
            return (TService)Get(typeof(TService));
        }

        public static Object Get(Type serviceType)
        {
            if (services.ContainsKey(serviceType))
                return services[serviceType];
            else
                return null;
        }
    }
}
