/*
 * COM-visible zoom choices: fit, 100 percent or 200 percent, numbered 0 to 2.
 */
using System.Runtime.InteropServices;

namespace App.Access
{
    [ComVisible(true)]
    public enum ZoomLevel
    {
        Fit = 0,
        Percent100 = 1,
        Percent200 = 2,
    }
}
