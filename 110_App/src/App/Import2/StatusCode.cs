/*
 * COM-visible status values: -1 for failure and three numbered codes, 4 to 6.
 */
using System.Runtime.InteropServices;

namespace App.Import2
{
    [ComVisible(true)]
    public enum StatusCode
    {
        Failure = -1,
        Code4 = 4,
        Code5 = 5,
        Code6 = 6,
    }
}
