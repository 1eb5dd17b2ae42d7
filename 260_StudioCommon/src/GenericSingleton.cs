using System;

namespace Studio.Common
{
    /// <summary>
    /// Holds the one process-wide instance of T, created with its public parameterless constructor
    /// the first time Instance is read.
    /// </summary>
    public static class GenericSingleton<T> where T : class, new()
    {
        private static readonly object mLock = new object();
        private static T mInstance;

        public static T Instance
        {
            get
            {
                if (mInstance == null)
                {
                    lock (mLock)
                    {
                        if (mInstance == null)
                            mInstance = new T();
                    }
                }
                return mInstance;
            }
        }
    }
}
