/*
 * Internal choice between light and dark themes, numbered from one.
 */
namespace App.Access
{
    internal enum ThemeVariant
    {
        Light = 1,
        Dark = 2,
    }
}
