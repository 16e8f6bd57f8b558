namespace valvinia.format
{
    /// <summary>
    /// A type that copies its fields both from and to T (the bank API wire types and their module
    /// counterparts).
    /// </summary>
    public interface ICopyFromTo<T> : ICopyFrom<T>, ICopyTo<T>
    {
    }
}
