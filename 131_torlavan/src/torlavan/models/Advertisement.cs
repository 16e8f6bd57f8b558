/*
 * Serializable wrapper for a results list of AdvertisementData id and text pairs.
 */
using System;
using System.Collections.Generic;

namespace torlavan.models
{
    [Serializable]
    public class Advertisement
    {
        public IList<AdvertisementData> results { get; set; }
    }
}
