namespace OBVEVO.Common.CS
{
    /// <summary>
    ///     Падеж
    /// </summary>
    public enum WordCase
    {
        //Именительный падеж
        Nominative = 0,

        //Родительной падеж
        Genitive = 1,

        //Творительный падеж
        Ablative = 2,

        //Дательный
        Dative = 3,

        //Предложный
        PrepositionalNoPreposition = 4,

        //Винительный
        Accusative = 5
    }
}
