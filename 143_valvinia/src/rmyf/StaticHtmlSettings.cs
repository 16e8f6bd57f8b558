/*
 * Extends the shared static HTML settings with a 90-day period limit.
 */
using valvinia.wbi;
using System.Security.Policy;

namespace valvinia.rmyf
{
    public class StaticHtmlSettings : valvinia.wbi.StaticHtmlSettings
    {
        public int Максимальное_количество_дней_в_периоде = 90;
    }
}
