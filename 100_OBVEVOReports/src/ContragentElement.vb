' Describes a debtor's bank-account elements for report templates. An abstract account base adds a
' closing date, bank tax ids, a registration number and a bank address to the attributes it
' inherits from EPhysicalAccountShort. Each concrete account class binds its attributes to its own
' parameter ids by setting Tag in its constructor. The numbers written to Tag are the same set as
' the class's shared _ParamIdentities array, so the two must be edited together. The pledge and
' confiscated-housing accounts derive straight from the short base and carry only four parameters.
Imports OBVEVO.Reports.CS.ReportLib.OfficeAddin
Imports OBVEVO.Reports.CS.ReportLib

Public MustInherit Class EPhysicalAccount
    Inherits EPhysicalAccountShort
    Sub New(ByVal name As String, kind As ElementKind, desc As String)
        MyBase.New(name, kind, desc)
    End Sub
    ''' <summary>
    ''' The five attributes below are declared with id 0 in AMAAttribute. Concrete subclasses give
    ''' them real parameter ids through Tag, and an attribute that a subclass does not tag gets no
    ''' id from that subclass.
    ''' </summary>
    <AMAAttribute(0, "Дата_закрытия", "________________")>
    <Action("Дата закрытия")>
    Protected closeDate As Attribute
    <AMAAttribute(0, "ИНН_банка", "________________")>
    <Action("ИНН банка")>
    Protected inn As Attribute
    <AMAAttribute(0, "КПП_банка", "________________")>
    <Action("КПП банка")>
    Protected kpp As Attribute
    <AMAAttribute(0, "ОГРН_банка", "________________")>
    <Action("ОГРН банка")>
    Protected ogrn As Attribute
    <AMAAttribute(0, "Адрес_банка", "________________")>
    <Action("Адрес банка", True)>
    Protected bankAddress As Attribute
End Class
''' <summary>
''' Счет должника - ИП, юр.лица, организаций (для формирования должных реквизитов)
''' </summary>
<Action("Основной расчетный счет", "Счета.Основной", BeginGroup:=True)>
Public Class EPhysicalPrimaryAccount
    Inherits EPhysicalAccount
    ''' <summary>
    ''' Eight ids, one for each Tag assigned below; closeDate is the only base attribute this class
    ''' leaves untagged.
    ''' </summary>
    Protected Friend Shared _ParamIdentities As Long() = {37, 14, 35, 55, 56, 546, 417, 418}
    Sub New()
        MyBase.New("Счета.Основной", ElementKind.Group, "Основной расчетный счет")
        Me.rs.Tag = 37
        bankName.Tag = 14
        bankAddress.Tag = 35
        ks.Tag = 55
        bik.Tag = 56
        ogrn.Tag = 546
        inn.Tag = 417
        kpp.Tag = 418
    End Sub
End Class

''' <summary>
''' Счет должника - ИП, юр.лица, организаций (для формирования должных реквизитов)
''' </summary>
<Action("Неосновной расчетный счет", "Счета.Неосновной")>
Public Class EPhysicalBankAccount
    Inherits EPhysicalAccount
    ''' <summary>
    ''' Seven ids; unlike the primary account, this class tags neither ogrn nor closeDate.
    ''' </summary>
    Protected Friend Shared _ParamIdentities As Long() = {273, 274, 275, 280, 279, 414, 415}
    Sub New()
        MyBase.New("Счета.Неосновной", ElementKind.Element, "Неосновной расчетный счет")
        Me.rs.Tag = 273
        bankName.Tag = 274
        bankAddress.Tag = 275
        ks.Tag = 280
        bik.Tag = 279
        inn.Tag = 414
        kpp.Tag = 415
    End Sub
End Class

''' <summary>
''' Счет для задатков
''' </summary>
<Action("Счет для задатков", "Счета.Задатки")>
Public Class EPhysicalMakingsAccount
    Inherits EPhysicalAccount
    ''' <summary>
    ''' Nine ids covering every attribute of EPhysicalAccount, including closeDate (771) and ogrn
    ''' (772). The Tags below use the same set of numbers, with ks and bik taking 767 and 766,
    ''' swapped relative to the array.
    ''' </summary>
    Protected Friend Shared _ParamIdentities As Long() = {763, 764, 765, 766, 767, 768, 769, 771, 772}

    Sub New()
        MyBase.New("Счета.Задатки", ElementKind.Group, "Счет для задатков")
        Me.rs.Tag = 763
        bankName.Tag = 764
        bankAddress.Tag = 765
        ks.Tag = 767
        bik.Tag = 766
        inn.Tag = 768
        kpp.Tag = 769
        ogrn.Tag = 772
        closeDate.Tag = 771
        ' Of the accounts here, only the deposit account also nests a bank address child element.
        Me.AppendChild(New EBankPrimaryAddress())
    End Sub
End Class

''' <summary>
''' Залоговый счет
''' </summary>
<Action("Залоговый счет", "Счета.Залоги")>
Public Class EPhysicalMortageAccount
    Inherits EPhysicalAccountShort
    ''' <summary>
    ''' Four ids, for the rs, bankName, ks and bik attributes inherited from EPhysicalAccountShort.
    ''' </summary>
    Protected Friend Shared _ParamIdentities As Long() = {881, 882, 883, 884}
    Sub New()
        MyBase.New("Счета.Залоги", ElementKind.Group, "Залоговый счет")
        Me.rs.Tag = 881
        bankName.Tag = 882
        Me.ks.Tag = 883
        bik.Tag = 884
    End Sub
End Class

''' <summary>
''' Счет по изъятому жилью
''' </summary>
<Action("Счет (изъятое жилье)", "Счета.Изъятое_жилье")>
Public Class EPhysicalConfiscatedBuildingAccount
    Inherits EPhysicalAccountShort
    ''' <summary>
    ''' Same four-attribute layout as the pledge account, bound to its own ids.
    ''' </summary>
    Protected Friend Shared _ParamIdentities As Long() = {885, 886, 887, 888}

    Sub New()
        MyBase.New("Счета.Изъятое_жилье", ElementKind.Group, "Счет (изъятое жилье)")
        Me.rs.Tag = 885
        bankName.Tag = 886
        Me.ks.Tag = 887
        bik.Tag = 888
    End Sub

End Class
