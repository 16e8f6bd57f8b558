/*
 * Task category as a main and a secondary name string.
 */
using System;

namespace GARTARO.Robot
{
    public class ТипЗадачи
    {
        public String Основной { get; set; }
        public String Второстепенный { get; set; }
    }
}
