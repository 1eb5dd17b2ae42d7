using System;

namespace VelraBex.Common.Common.Utils
{
    /// <summary>
    /// Creates T inside its own app domain; disposing unloads the domain with everything T loaded.
    /// </summary>
    public sealed class IsolatedAppDomain<T> : IDisposable where T : MarshalByRefObject
    {
        private AppDomain domain;

        public IsolatedAppDomain()
        {
            domain = AppDomain.CreateDomain("Isolated:" + Guid.NewGuid(), null, AppDomain.CurrentDomain.SetupInformation);
            Value = (T)domain.CreateInstanceAndUnwrap(typeof(T).Assembly.FullName, typeof(T).FullName);
        }

        public T Value { get; }

        public void Dispose()
        {
            if (domain != null)
            {
                AppDomain.Unload(domain);
                domain = null;
            }
        }
    }
}
