namespace OBVEVO.Domain.Mails
{
    /// <summary>
    /// These are plain numbers, not bit flags. Spouse | Child gives 1 | 7 = 7, which is Child, not
    /// SpouseAndChild 9, so the combined member must be picked directly.
    /// </summary>
    public enum MeasureReportType
    {
        None = 0,               // Не определено
        Spouse = 1,             // Супруг должника
        Former = 2,             // Бывший супруг должника
        SpouseAndFormer = 3,    // Супруг и бывший супруг должника
        DebtorAndSpouse = 4,    // Должник и его супруг
        DebtorAndFormer = 5,    // Должник и его бывший супруг
        DebtorAndSpouseAndFormer = 6,   // Должник, его супруг и бывший супруг
        Child = 7,              // Ребенок
        DebtorAndChild = 8,     // Должник и ребенок
        SpouseAndChild = 9,     // Супруг и ребенок
        FormerAndChild = 10,    // Бывший супруг и ребенок
        DebtorAndSpouseAndChild = 11, // Должник, супруг и ребенок
        DebtorAndFormerAndChild = 12, // Должник, бывший супруг и ребенок
        SpouseAndFormerAndChild = 13, // Супруг, бывший супруг и ребенок
        Union = 14              // Объединенный объект
    }
}
