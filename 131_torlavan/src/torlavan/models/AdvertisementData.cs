/*
 * Serializable id and text pair, the element type of Advertisement.results.
 */
using System;

namespace torlavan.models
{
    [Serializable]
    public class AdvertisementData
    {
        public string id { get; set; }
        public string text { get; set; }
    }
}
