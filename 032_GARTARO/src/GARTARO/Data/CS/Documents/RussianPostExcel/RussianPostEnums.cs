namespace GARTARO.Data.CS.Documents.RussianPostExcel
{
    /// <summary>
    /// Kind of an item of the Russian Post batch list; RussianPostExcelGeneration writes the value
    /// into MAILTYPE, so the values are the post's mail-type codes.
    /// </summary>
    public enum RussianPostMailTypes
    {
        Package = 4,
        EMS = 7,
        BusinessLetter = 15
    }

    /// <summary>How the postage of an item is paid (PAYMENTMETHOD; the generator maps each to its letter).</summary>
    public enum RussianPostPaymentMethods
    {
        Stamp,
        Franking,
        OnlinePaymentMark,
        Cashless
    }

    /// <summary>How the delivery of an item is notified (NOTIFICATIONTYPE; the generator maps each to its letter).</summary>
    public enum RussianPostNotificationTypes
    {
        WithoutNotice,
        SimpleNotice,
        OrderedNotice,
        ElectronicNotice,
        UzeuvNotice
    }
}
