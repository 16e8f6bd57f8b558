Namespace OBVEVO.CreditorRegistry.Models

    ''' <summary>
    ''' Часть очереди реестра (байтовое поле part требования: 1, 2, 4)
    ''' </summary>
    Public Enum ЧастьОчереди As Byte
        ОбеспеченнаяЗалогом = 1
        НеОбеспеченнаяЗалогом = 2
        ШтрафныеСанкции = 4
    End Enum
End Namespace
