namespace OBVEVO.DBUpdate
{
    /// <summary>
    /// Base of the upgrade tasks that rewrite stored data (JsonUpdate272To273): each one is created
    /// by the program's database updater and run through its own Update method.
    /// </summary>
    public abstract class AbstractTask
    {
    }
}
