using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using App.Resources;
using log4net;

namespace App.Core
{
    /// <summary>
    /// Менеджер компонентов WebBrowser
    /// </summary>
    public class BrowserPool
    {
        private static readonly ILog log = LogManager.GetLogger(typeof (BrowserPool));
        /// <summary>
        /// Static and shared by every caller. No locking is done, so calls belong on the UI thread
        /// that owns the WebBrowser controls.
        /// </summary>
        private static readonly List<WebBrowser> browsers = new List<WebBrowser>();

        [CompilerGenerated]
        public static WebBrowser PrimaryBrowser() => GetOrCreate(0);

        /// <summary>
        /// Получить WebBrowser из внутренней коллекции. Если коллекция не содержит объекта по индексу 1, объект в коллекцию будет добавлен. 
        /// </summary>
        [CompilerGenerated]
        public static WebBrowser SecondaryBrowser() => GetOrCreate(1);

        /// <summary>
        /// Получить WebBrowser из внутренней коллекции. Если коллекция не содержит объекта по индексу 2, объект в коллекцию будет добавлен. 
        /// </summary>
        [CompilerGenerated]
        public static WebBrowser TertiaryBrowser() => GetOrCreate(2);

        public static WebBrowser GetBrowser(int index) => GetOrCreate(index);

        /// <summary>
        /// Grows the list up to index and returns that entry, so index 2 on an empty pool
        /// creates three browsers and returns the last one. Existing browsers are reused, never
        /// replaced. A negative index throws from the indexer.
        /// </summary>
        private static WebBrowser GetOrCreate(int index)
        {
            if (BrowserPool.browsers.Count >= index + 1)
            {
                BrowserPool.log.Info(StringTable.biV() + BrowserPool.browsers.Count);
                return BrowserPool.browsers[index];
            }
            while (BrowserPool.browsers.Count < index + 1)
                BrowserPool.browsers.Add(new WebBrowser());
            BrowserPool.log.Info(StringTable.biV() + BrowserPool.browsers.Count);
            return BrowserPool.browsers[index];
        }
    }
}
