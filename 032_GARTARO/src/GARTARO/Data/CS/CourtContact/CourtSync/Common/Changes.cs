/*
 * Bit flags for changed court contact fields; All joins the four field bits, and NeedAdd (-1) sets
 * every bit.
 */
using System;

namespace GARTARO.Data.CS.CourtContact.CourtSync.Common
{
    [Flags]
    public enum Changes
    {
        NeedAdd = -1,
        None = 0,
        Address = 1,
        Name = 2,
        INN = 4,
        NumberPrefix = 8,
        All = Address | Name | INN | NumberPrefix
    }   // enum Changes
}
