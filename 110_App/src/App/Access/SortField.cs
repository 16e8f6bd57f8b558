/*
 * COM-visible fields a list can be sorted by, numbered from zero.
 */
using System.Runtime.InteropServices;

namespace App.Access
{
    [ComVisible(true)]
    public enum SortField
    {
        Id = 0,
        Name = 1,
        Date = 2,
        Size = 3,
        Type = 4,
        Owner = 5,
        Priority = 6,
    }
}
