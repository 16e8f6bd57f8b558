namespace BuildingData
{
    /// <summary>
    /// The background colour of an imported bank operation's status (OperationStatusFormatter, OperationDescribeModel).
    /// </summary>
    public enum PrimaryColor
    {
        Green,
        Blue,
        Red,
        Violet,
        Yellow
    }

    /// <summary>
    /// The text colour of an operation's status. Numbered as PrimaryColor: a status without its own text colour
    /// takes the one of its background's number (Violet gives Black).
    /// </summary>
    public enum ChartColor
    {
        Green,
        Blue,
        Red,
        Black,
        Yellow
    }
}
