/*
 * The statuses are numbered implicitly from 0, so Opened is the default value.
 */
namespace GARTARO.Domain
{
    public enum TaskStatus
    {
        Opened,
        Done,
        Ignored,
    }
}
