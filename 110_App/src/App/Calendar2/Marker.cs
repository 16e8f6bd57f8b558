/*
 * An empty sealed class with no state or behavior.
 */
namespace App.Calendar2;

public sealed class Marker
{
    public Marker()
    {
    }
}
