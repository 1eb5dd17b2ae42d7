/*
 * Marks a property that ServicesManager.InjectService fills with the service registered under the
 * given type.
 */
using System;

namespace Studio.Infrastructure
{
    [AttributeUsage(AttributeTargets.Property)]
    public sealed class ServiceInjectionAttribute : Attribute
    {
        private Type serviceType;

        public ServiceInjectionAttribute(Type serviceType)
        {
            this.serviceType = serviceType;

        }

        public Type ServiceType
        {
            get
            {
                return this.serviceType;
            }
        }
    }
}
