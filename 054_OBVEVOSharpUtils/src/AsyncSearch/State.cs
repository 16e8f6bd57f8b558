namespace OBVEVO.SharpUtils.AsyncSearch;

/// <summary>
/// Стадия части ответа
/// </summary>
public enum State
{
    Start,
    Wait,
    Started,
    GotResult,
    NextPortion,
    OnPortion,
    Done
}
