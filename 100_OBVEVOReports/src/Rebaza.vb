' Describes report elements for a debtor enterprise: its bank accounts (each with a nested
' bank-address element), its registered and actual addresses, its registration codes and its
' director. Each element passes a name, an ElementKind and a description to its base constructor
' and exposes its fields as Attribute objects. Their numeric ids come either from the first
' AMAAttribute argument or from a Tag set in the constructor. Each class also keeps a shared
' _ParamIdentities list that repeats those ids. Only the two debtor address classes compute values
' here, reading the first debtor row of a BaseGenerator cache one column at a time; Option Strict
' Off lets that code assign the Object context to a BaseGenerator variable without a cast.
Option Strict Off

Imports OBVEVO
Imports OBVEVO.Reports.CS.ReportLib


''' <summary>
''' Holds the nine attributes common to every account kind. Their AMAAttribute id is 0 here, and
''' each concrete account assigns the real ids through Tag in its constructor, so a new subclass
''' must set all nine tags.
''' </summary>
Public MustInherit Class EDeptorAccount
    Inherits AMAElement



    Sub New(ByVal name As String, ByVal kind As OBVEVO.Reports.CS.ReportLib.ElementKind, ByVal desc As String)
        MyBase.New(name, kind, desc)
    End Sub

    <AMAAttribute(0, "Номер", "________________")> _
    <CS.ReportLib.OfficeAddin.Action("Номер")> _
    Protected rs As OBVEVO.Reports.CS.ReportLib.Attribute

    <AMAAttribute(0, "Банк", "________________")> _
    <CS.ReportLib.OfficeAddin.Action("Наименование банка")> _
    Protected bankName As OBVEVO.Reports.CS.ReportLib.Attribute

    <AMAAttribute(0, "Дата_закрытия", "________________")> _
    <CS.ReportLib.OfficeAddin.Action("Дата закрытия")> _
    Protected closeDate As OBVEVO.Reports.CS.ReportLib.Attribute

    <AMAAttribute(0, "КС_банка", "________________")> _
    <CS.ReportLib.OfficeAddin.Action("КС банка")> _
    Protected ks As OBVEVO.Reports.CS.ReportLib.Attribute

    <AMAAttribute(0, "БИК_банка", "________________")> _
    <CS.ReportLib.OfficeAddin.Action("БИК банка")> _
    Protected bik As OBVEVO.Reports.CS.ReportLib.Attribute

    <AMAAttribute(0, "ИНН_банка", "________________")> _
    <CS.ReportLib.OfficeAddin.Action("ИНН банка")> _
    Protected inn As OBVEVO.Reports.CS.ReportLib.Attribute

    <AMAAttribute(0, "КПП_банка", "________________")> _
    <CS.ReportLib.OfficeAddin.Action("КПП банка")> _
    Protected kpp As OBVEVO.Reports.CS.ReportLib.Attribute

    <AMAAttribute(0, "ОГРН_банка", "________________")> _
    <CS.ReportLib.OfficeAddin.Action("ОГРН банка")> _
    Protected ogrn As OBVEVO.Reports.CS.ReportLib.Attribute

    <AMAAttribute(0, "Адрес_банка", "________________")> _
    <CS.ReportLib.OfficeAddin.Action("Адрес банка", True)> _
    Protected bankAddress As OBVEVO.Reports.CS.ReportLib.Attribute

    Protected _regAddress As EBankRegAddress = Nothing


End Class

'Счета
<CS.ReportLib.OfficeAddin.Action("Основной расчетный счет", "Счета.Основной")> _
Public Class EDeptorPrimaryAccount
    Inherits EDeptorAccount

    ''' <summary>
    ''' Holds the same nine ids the constructor writes into the tags, so the two must be edited
    ''' together. The ids of the nested EBankPrimaryAddress are not part of this list.
    ''' </summary>
    Protected Friend Shared _ParamIdentities As Long() = {37, 14, 35, 55, 56, 417, 418, 591, 416}

    Sub New()
        ' This account uses the Grouping kind, while the other three account kinds here use List.
        MyBase.New("Счета.Основной", OBVEVO.Reports.CS.ReportLib.ElementKind.Grouping, "Основной расчетный счет")
        rs.Tag = 37
        bankName.Tag = 14
        bankAddress.Tag = 35
        ks.Tag = 55
        bik.Tag = 56
        inn.Tag = 417
        kpp.Tag = 418
        ogrn.Tag = 591
        closeDate.Tag = 416
        ' The primary account gets its own bank-address element with ids 592 to 597, separate from
        ' the address sets used by the other accounts.
        Me.AppendChild(New EBankPrimaryAddress)

    End Sub

End Class

<CS.ReportLib.OfficeAddin.Action("Неосновной расчетный счет", "Счета.Неосновной")> _
Public Class EDeptorBankAccount
    Inherits EDeptorAccount

    ''' <summary>
    ''' Matches the tags set below one for one; keep both in step when an id changes.
    ''' </summary>
    Protected Friend Shared _ParamIdentities As Long() = {273, 274, 275, 280, 279, 414, 415, 582, 413}

    Sub New()
        MyBase.New("Счета.Неосновной", OBVEVO.Reports.CS.ReportLib.ElementKind.List, "Неосновной расчетный счет")
        rs.Tag = 273
        bankName.Tag = 274
        bankAddress.Tag = 275
        KS.Tag = 280
        BIK.Tag = 279
        inn.Tag = 414
        kpp.Tag = 415
        ogrn.Tag = 582
        closeDate.Tag = 413
        ' Shares EBankAddress, with ids 583 to 588, with the deposit account.
        Me.AppendChild(New EBankAddress)

    End Sub
End Class

<CS.ReportLib.OfficeAddin.Action("Текущий расчетный счет", "Счета.Текущий")> _
Public Class EDeptorCurrentAccount
    Inherits EDeptorAccount

    ''' <summary>
    ''' Unlike the other account classes, this is a property that hides the inherited name. It
    ''' returns the account ids followed by the nested EBankRegAddress ids: 9 + 6 = 15 values,
    ''' ending with 489, 490, 491, 492, 589, 590. A new array is built on every read.
    ''' </summary>
    Public Shared Shadows ReadOnly Property _ParamIdentities() As Long()
        Get
            Dim paramIds() As Long = {276, 277, 278, 282, 281, 485, 486, 488, 546}
            Dim newIds As New ArrayList
            newIds.AddRange(paramIds)
            newIds.AddRange(EBankRegAddress._ParamIdentities)
            ' ToArray with GetType(Long) yields a typed array that DirectCast can turn into
            ' Long(); the untyped ToArray() would return Object() and the cast would fail.
            Return DirectCast(newIds.ToArray(GetType(Long)), Long())
        End Get
    End Property

    Sub New()
        MyBase.New("Счета.Текущий", OBVEVO.Reports.CS.ReportLib.ElementKind.List, "Текущий расчетный счет")
        rs.Tag = 276
        bankName.Tag = 277
        bankAddress.Tag = 278
        KS.Tag = 282
        BIK.Tag = 281
        inn.Tag = 485
        kpp.Tag = 486
        closeDate.Tag = 488
        ogrn.Tag = 546
        ' The nested EBankRegAddress is the reason the id property above appends that class's ids.
        Me.AppendChild(New EBankRegAddress)

    End Sub
End Class

<CS.ReportLib.OfficeAddin.Action("Счет для задатков", "Счета.Задатки")> _
Public Class EDeptorBankMakingsAccount
    Inherits EDeptorAccount

    ''' <summary>
    ''' Lists 766 before 767, while the constructor gives 766 to bik and 767 to ks; the list holds
    ''' the same set of ids as the tags.
    ''' </summary>
    Protected Friend Shared _ParamIdentities As Long() = {763, 764, 765, 766, 767, 768, 769, 771, 772}

    Sub New()
        MyBase.New("Счета.Задатки", OBVEVO.Reports.CS.ReportLib.ElementKind.List, "Счет для задатков")
        rs.Tag = 763
        bankName.Tag = 764
        bankAddress.Tag = 765
        ks.Tag = 767
        bik.Tag = 766
        inn.Tag = 768
        kpp.Tag = 769
        ogrn.Tag = 772
        closeDate.Tag = 771
        ' Uses the same EBankAddress type as the non-primary account, so both share ids 583 to
        ' 588.
        Me.AppendChild(New EBankAddress)

    End Sub
End Class

''' <summary>
''' Base for the enterprise's own addresses; zipCode, province, city and line come from AMAAddress.
''' Tags are reset to 0 before InitFullAddress, and the subclasses then tag only province, city and
''' line. As a result, zipCode keeps tag 0 and is absent from their _ParamIdentities.
''' </summary>
Public MustInherit Class EDeptorAddress
    Inherits AMAAddress

    Sub New(ByVal name As String, ByVal kind As OBVEVO.Reports.CS.ReportLib.ElementKind, ByVal desc As String)
        MyBase.New(name, kind, desc)
        zipCode.Tag = 0
        province.Tag = 0
        city.Tag = 0
        line.Tag = 0
        InitFullAddress()
    End Sub

    ''' <summary>
    ''' Fills one address part from column colName of the first debtor row, then calls
    ''' EvalAddressies. Nothing is evaluated when the context is not a BaseGenerator, the debtor
    ''' table has no rows, or the column is null. A column name outside the eight listed evaluates
    ''' no part but still runs EvalAddressies.
    ''' </summary>
    Protected Overloads Sub EvalAddress(ByVal context As Object, ByVal colName As String)
        ' Runs on every call and before the type test, so it also runs for contexts that are then
        ' skipped.
        InitAttributes(Me, context)
        If TypeOf context Is BaseGenerator Then
            Dim bc As BaseGenerator
            bc = context
            ' AndAlso short-circuits, so row 0 is indexed only when the table has at least one
            ' row.
            If bc.DeptorCache.Deptor.Count > 0 AndAlso Not bc.DeptorCache.Deptor(0).IsNull(colName) Then
                Select Case colName
                    Case "post_index", "post_index2"
                        zipCode.Eval(bc.DeptorCache.Deptor(0).Item(colName))
                    Case "region1", "region2"
                        province.Eval(bc.DeptorCache.Deptor(0).Item(colName))
                    Case "city", "city2"
                        city.Eval(bc.DeptorCache.Deptor(0).Item(colName))
                    Case "a_address", "a_address2"
                        line.Eval(bc.DeptorCache.Deptor(0).Item(colName))
                End Select
                Me.EvalAddressies()
            End If
        End If
    End Sub

End Class


''' <summary>
''' Bank legal address whose ids, 583 to 588, sit directly in the AMAAttribute arguments and match
''' _ParamIdentities. The constructor sets no tags.
''' </summary>
<CS.ReportLib.OfficeAddin.Action("Юридический адрес", "Юр_адрес")> _
Public Class EBankAddress
    Inherits AMAElement
    <AMAAttribute(583, "Индекс", "________")> _
    <CS.ReportLib.OfficeAddin.Action("Индекс")> _
    Protected zipCode As OBVEVO.Reports.CS.ReportLib.Attribute

    <AMAAttribute(584, "Регион", "________")> _
    <CS.ReportLib.OfficeAddin.Action("Регион")> _
    Protected province As OBVEVO.Reports.CS.ReportLib.Attribute

    <AMAAttribute(585, "Город", "г. ______")> _
    <CS.ReportLib.OfficeAddin.Action("Город")> _
    Protected city As OBVEVO.Reports.CS.ReportLib.Attribute

    <AMAAttribute(586, "Улица", "________________________")> _
    <CS.ReportLib.OfficeAddin.Action("Улица")> _
    Protected line As OBVEVO.Reports.CS.ReportLib.Attribute

    <AMAAttribute(587, "Полный", "________________________")> _
    <CS.ReportLib.OfficeAddin.Action("Полный", True)> _
    Protected address As OBVEVO.Reports.CS.ReportLib.Attribute

    <AMAAttribute(588, "Полный_новый", "________________________")> _
    <CS.ReportLib.OfficeAddin.Action("Полный (новый формат)")> _
    Protected addressNew As OBVEVO.Reports.CS.ReportLib.Attribute

    Protected Friend Shared _ParamIdentities As Long() = {583, 584, 585, 586, 587, 588}

    Sub New()
        MyBase.New("Юр_адрес", OBVEVO.Reports.CS.ReportLib.ElementKind.Grouping, "Юридический адрес банка")

    End Sub

End Class

''' <summary>
''' Same layout as EBankAddress but with ids 592 to 597; only the primary account appends it.
''' </summary>
<CS.ReportLib.OfficeAddin.Action("Юридический адрес", "Юр_адрес")> _
Public Class EBankPrimaryAddress
    Inherits AMAElement
    <AMAAttribute(592, "Индекс", "________")> _
    <CS.ReportLib.OfficeAddin.Action("Индекс")> _
    Protected zipCode As OBVEVO.Reports.CS.ReportLib.Attribute

    <AMAAttribute(593, "Регион", "________")> _
    <CS.ReportLib.OfficeAddin.Action("Регион")> _
    Protected province As OBVEVO.Reports.CS.ReportLib.Attribute

    <AMAAttribute(594, "Город", "г. ______")> _
    <CS.ReportLib.OfficeAddin.Action("Город")> _
    Protected city As OBVEVO.Reports.CS.ReportLib.Attribute

    <AMAAttribute(595, "Улица", "________________________")> _
    <CS.ReportLib.OfficeAddin.Action("Улица")> _
    Protected line As OBVEVO.Reports.CS.ReportLib.Attribute

    <AMAAttribute(596, "Полный", "________________________")> _
    <CS.ReportLib.OfficeAddin.Action("Полный", True)> _
    Protected address As OBVEVO.Reports.CS.ReportLib.Attribute

    <AMAAttribute(597, "Полный_новый", "________________________")> _
    <CS.ReportLib.OfficeAddin.Action("Полный (новый формат)")> _
    Protected addressNew As OBVEVO.Reports.CS.ReportLib.Attribute

    Protected Friend Shared _ParamIdentities As Long() = {592, 593, 594, 595, 596, 597}


    Sub New()
        MyBase.New("Юр_адрес", OBVEVO.Reports.CS.ReportLib.ElementKind.Grouping, "Юридический адрес банка")

    End Sub


End Class

''' <summary>
''' Same layout with ids 489 to 492, 589 and 590; the current account appends it and adds these ids
''' to its own list.
''' </summary>
<CS.ReportLib.OfficeAddin.Action("Юридический адрес", "Юр_адрес")> _
Public Class EBankRegAddress
    Inherits AMAElement
    <AMAAttribute(489, "Индекс", "________")> _
    <CS.ReportLib.OfficeAddin.Action("Индекс")> _
    Protected zipCode As OBVEVO.Reports.CS.ReportLib.Attribute

    <AMAAttribute(490, "Регион", "________")> _
    <CS.ReportLib.OfficeAddin.Action("Регион")> _
    Protected province As OBVEVO.Reports.CS.ReportLib.Attribute

    <AMAAttribute(491, "Город", "г. ______")> _
    <CS.ReportLib.OfficeAddin.Action("Город")> _
    Protected city As OBVEVO.Reports.CS.ReportLib.Attribute

    <AMAAttribute(492, "Улица", "________________________")> _
    <CS.ReportLib.OfficeAddin.Action("Улица")> _
    Protected line As OBVEVO.Reports.CS.ReportLib.Attribute


    <AMAAttribute(589, "Полный", "________________________")> _
    <CS.ReportLib.OfficeAddin.Action("Полный", True)> _
    Protected address As OBVEVO.Reports.CS.ReportLib.Attribute

    <AMAAttribute(590, "Полный_новый", "________________________")> _
    <CS.ReportLib.OfficeAddin.Action("Полный (новый формат)")> _
    Protected addressNew As OBVEVO.Reports.CS.ReportLib.Attribute

    Protected Friend Shared _ParamIdentities As Long() = {489, 490, 491, 492, 589, 590}


    Sub New()
        MyBase.New("Юр_адрес", OBVEVO.Reports.CS.ReportLib.ElementKind.Grouping, "Юридический адрес банка")

    End Sub

End Class

''' <summary>
''' Registered address of the enterprise. The constructor gives 16 to city, 38 to province and 71 to
''' line, and the array lists those ids in numeric order.
''' </summary>
<CS.ReportLib.OfficeAddin.Action("Юридический адрес", "Юр_адрес")> _
Public Class EDeptorRegAddress
    Inherits EDeptorAddress

    Protected Friend Shared _ParamIdentities As Long() = {16, 38, 71}

    Sub New()
        MyBase.New("Юр_адрес", OBVEVO.Reports.CS.ReportLib.ElementKind.Grouping, "Юридический адрес предприятия")
        city.Tag = 16
        line.Tag = 71
        province.Tag = 38
    End Sub

    ''' <summary>
    ''' Reads post_index, region1, city and a_address in turn. Each call is separate, so
    ''' InitAttributes and EvalAddressies run four times, and a null column skips only its own part.
    ''' </summary>
    Protected Overrides Sub _Eval(ByVal context As Object)
        EvalAddress(context, "post_index")
        EvalAddress(context, "region1")
        EvalAddress(context, "city")
        EvalAddress(context, "a_address")
    End Sub
End Class

<CS.ReportLib.OfficeAddin.Action("Фактический адрес", "Почт_адрес")> _
Public Class EDeptorPostAddress
    Inherits EDeptorAddress

    Protected Friend Shared _ParamIdentities As Long() = {305, 306, 307}

    Sub New()
        MyBase.New("Почт_адрес", OBVEVO.Reports.CS.ReportLib.ElementKind.Grouping, "Фактический адрес предприятия")
        city.Tag = 306
        line.Tag = 307
        province.Tag = 305
    End Sub


    ''' <summary>
    ''' Follows the same steps as the registered address but uses the columns whose names end in 2,
    ''' with tags 305 to 307.
    ''' </summary>
    Protected Overrides Sub _Eval(ByVal context As Object)
        EvalAddress(context, "post_index2")
        EvalAddress(context, "region2")
        EvalAddress(context, "city2")
        EvalAddress(context, "a_address2")
    End Sub
End Class


''' <summary>
''' Registration codes whose ids sit in the attribute declarations and are repeated in
''' _ParamIdentities; no values are computed in this class.
''' </summary>
<CS.ReportLib.OfficeAddin.Action("Учетные коды", "Коды")> _
Public Class EDeptorInfo
    Inherits AMAElement

    <AMAAttribute(20, "ИНН", "________________")> _
    <CS.ReportLib.OfficeAddin.Action("ИНН", True)> _
    Protected inn As OBVEVO.Reports.CS.ReportLib.Attribute

    <AMAAttribute(59, "КПП", "____________")> _
    <CS.ReportLib.OfficeAddin.Action("КПП")> _
    Protected kpp As OBVEVO.Reports.CS.ReportLib.Attribute

    <AMAAttribute(70, "ОКВЕД", "____________")> _
    <CS.ReportLib.OfficeAddin.Action("ОКВЭД")> _
    Protected okved As OBVEVO.Reports.CS.ReportLib.Attribute

    <AMAAttribute(91, "ОКПО", "____________")> _
    <CS.ReportLib.OfficeAddin.Action("ОКПО")> _
    Protected okpo As OBVEVO.Reports.CS.ReportLib.Attribute

    <AMAAttribute(92, "ОГРН", "____________")> _
    <CS.ReportLib.OfficeAddin.Action("ОГРН")> _
    Protected ogrn As OBVEVO.Reports.CS.ReportLib.Attribute

    <AMAAttribute(540, "РЕГНФСС", "____________")> _
    <CS.ReportLib.OfficeAddin.Action("РЕГ Н ФСС")> _
    Protected reg_fss As OBVEVO.Reports.CS.ReportLib.Attribute

    <AMAAttribute(541, "РЕГНПФР", "____________")> _
    <CS.ReportLib.OfficeAddin.Action("РЕГ Н ПФР")> _
    Protected reg_pfr As OBVEVO.Reports.CS.ReportLib.Attribute

    Protected Friend Shared _ParamIdentities As Long() = {20, 59, 70, 91, 92, 540, 541}

    Sub New()
        MyBase.New("Коды", OBVEVO.Reports.CS.ReportLib.ElementKind.Grouping, "Учетные коды")
    End Sub

End Class


''' <summary>
''' Holds the director's short and full name under ids 19 and 40. Unlike the other concrete classes
''' here, it carries no class-level Action attribute.
''' </summary>
Public Class EDeptorDirector
    Inherits AMAElement

    <AMAAttribute(19, "ИО_Фамилия", "____________")> _
    <CS.ReportLib.OfficeAddin.Action("И.О. Фамилия")> _
    Protected shortName As OBVEVO.Reports.CS.ReportLib.Attribute

    <AMAAttribute(40, "ФИО", "________________________")> _
    <CS.ReportLib.OfficeAddin.Action("ФИО")> _
    Protected fullName As OBVEVO.Reports.CS.ReportLib.Attribute

    Protected Friend Shared _ParamIdentities As Long() = {19, 40}


    Sub New()
        MyBase.New("Руководитель", OBVEVO.Reports.CS.ReportLib.ElementKind.Grouping, "Руководитель предприятия")
    End Sub

End Class
