/*
 * Serializable postal address kept as four plain strings, embedded by РеквизитыАУ.
 */
using System;

namespace qualavik.obledor.seed
{
    [Serializable]
    public class Адрес
    {
        public string Индекс { get; set; }
        public string Регион { get; set; }
        public string Город { get; set; }
        public string УлицаДомКвартира { get; set; }

    }
}
