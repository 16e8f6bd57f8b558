namespace OBVEVO.Analytics.RussianPost.Models { 
    /// <summary>
    /// No explicit values, so CASHLESS is 0 and reordering members changes the stored numbers.
    /// </summary>
    public enum RussianPostPaymentMethods
    {
        CASHLESS, // Безналичный расчет
        STAMP, // Наличный расчет (почтовая марка)
        FRANKING, // Наличный расчет (франкотипный штамп)
        ONLINE_PAYMENT_MARK // Место для Электронной марки, активируемой оплатой
    }
}
