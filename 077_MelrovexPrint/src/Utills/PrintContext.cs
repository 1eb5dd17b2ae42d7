using System.Drawing.Printing;

namespace Melrovex.Print.Utills
{
    /// <summary>
    /// Static holder that lets components reach the current page's graphics and settings without
    /// passing them through every Render call.
    /// </summary>
    public sealed class PrintContext
    {
        private static GraphicsProxy mGraphicsProxy;
        /// <summary>
        /// Получает или задает графический контекст для освоения
        /// </summary>
        public static GraphicsProxy GraphicsProxy { get {return mGraphicsProxy;} set { mGraphicsProxy = value; } }
        
        private static PageSettings mPageSettings;
        /// <summary>
        /// Получает или задает параметры страницы для освоения
        /// </summary>
        public static PageSettings PageSettings { get {return mPageSettings;} set { mPageSettings = value; } }
        
        /// <summary>
        /// Проверяет инициализирован ли контекст печати
        /// </summary>
        public static bool IsInitialized { get {return mPageSettings != null && mGraphicsProxy != null;} }
        
        /// <summary>
        /// Очистить контекст
        /// </summary>
        public static void Clear()
        {
            // Cleared after every page, so the context is valid only during page rendering.
            mPageSettings = null;
            mGraphicsProxy= null;
        }
        
        private PrintContext() {}
    }
}
