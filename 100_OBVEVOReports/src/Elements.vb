' Supplies the base for report elements whose attributes are filled from a generator's parameter
' table; it is compiled only when BU or BSP is defined. AMAAttribute stores a numeric parameter id
' in an attribute's Tag. XSetValueByParams turns that id into a GUID, finds the matching row in
' gen.Params and evaluates the attribute with the row's value. AMAElement._Eval runs this for each
' attribute from GetAttributes when the context is a BaseGenerator, and each subclass decides
' whether its own values are set before or after that pass. AMAAddress builds its full-address
' attributes from four component attributes once the pass is done.
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.InternalDS
Imports OBVEVO.Domain
Imports OBVEVO.Data.CS
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Word
Imports OBVEVO.Reports.CS
Imports OBVEVO.Reports.CS.ReportLib
Imports OBVEVO.Reports.CS.ReportLib.OfficeAddin

#If BU Or BSP Then
Module utils
    Const noneString As String = "Выбрать…"
    ''' <summary>
    ''' Extension called by InitAttributes. Attributes whose Tag is an array, such as the composed
    ''' address attributes, are skipped; any other Tag is read as a long parameter id.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Sub XSetValueByParams(element As CS.ReportLib.IAttribute, gen As BaseGenerator)
        If Not TypeOf (element.Tag) Is Array Then
            ' Example: Tag 875 is converted by Util.ConvertLongToGuid, and the filter becomes
            ' param_id='<that guid>'. Only the first matching row is used.
            Dim rows As DataRow() = gen.Params.Select(String.Format("param_id='{0}'", Util.ConvertLongToGuid(CLng(element.Tag)).ToString))
            If rows.Length > 0 Then
                Dim paramRow As PropsRow = CType(rows(0), PropsRow)
                ' Parameter 741 is cleared to an empty string when its row value is empty or the
                ' placeholder.
                If element.Tag.ToString() = "741" Then
                    If (String.IsNullOrEmpty(paramRow.value) OrElse paramRow.value = noneString) Then
                        element.Value = String.Empty
                    End If
                End If

                ' '-' and the placeholder both mean nothing was chosen, so the attribute keeps its
                ' current value and is not evaluated.
                If (paramRow.value <> "-" AndAlso paramRow.value.Trim <> noneString) Then
                    element.Eval(paramRow.value)
                End If

            End If
        End If
    End Sub

End Module


<AttributeUsage(AttributeTargets.Field)> _
Public Class AMAAttribute : Inherits ElementAttribute
    ''' <summary>
    ''' The id becomes the Tag that XSetValueByParams looks up; ivalue defaults to an empty string.
    ''' </summary>
    Public Sub New(ByVal Id As Long, ByVal name As String, Optional ByVal ivalue As String = "")
        MyBase.New(name, ivalue)
        Tag = Id
    End Sub
End Class

Public MustInherit Class AMAElement : Inherits Element
    Friend TagList As ArrayList
    Friend Shared Sub InitAttributes(ByVal ele As AMAElement, ByVal context As Object)
        If TypeOf context Is BaseGenerator Then
            Dim gen As BaseGenerator = CType(context, BaseGenerator)
            For Each attr As ReportLib.Attribute In ele.GetAttributes
                attr.XSetValueByParams(gen)
            Next
        End If

    End Sub
    ''' <summary>
    ''' Case-insensitive substring test against each string in TagList, returning False when TagList
    ''' was never set. Example: 'ab' matches the tag 'XABY'.
    ''' </summary>
    Protected Function Contains(ByVal str As String) As Boolean
        If Me.TagList Is Nothing Then Return False
        For Each tag As String In Me.TagList
            If tag.ToUpper.IndexOf(str.ToUpper) >= 0 Then
                Return True
            End If
        Next

        Return False
    End Function

    Protected Overrides Sub _Eval(ByVal context As Object)
        InitAttributes(Me, context)
    End Sub

    ''' <summary>
    ''' Returns Nothing here; container elements override it to join their own ids with their
    ''' children's ids.
    ''' </summary>
    Public Overridable ReadOnly Property ParamIdentities() As Long()
        Get
            Return Nothing
        End Get
    End Property

    Public Sub New(ByVal name As String, ByVal kind As ElementKind, ByVal desc As String)
        MyBase.New(name, kind, desc)
    End Sub

End Class

Public MustInherit Class AMAAddress
    Inherits AMAElement

    ''' <summary>
    ''' Replacing both full-address Tags with arrays of the component Tags makes XSetValueByParams
    ''' skip them. As a result, they are never looked up by their id 0.
    ''' </summary>
    Protected Sub InitFullAddress()
        Me.address.Tag = New Object() {Me.zipCode.Tag, Me.province.Tag, Me.city.Tag, Me.line.Tag}
        Me.addressNew.Tag = New Object() {Me.zipCode.Tag, Me.province.Tag, Me.city.Tag, Me.line.Tag}
    End Sub
    <ElementAttribute("Индекс", "________")> _
    <Action("Индекс")> _
    Protected zipCode As ReportLib.Attribute
    <ElementAttribute("Регион", "________")> _
    <Action("Регион")> _
    Protected province As ReportLib.Attribute
    <ElementAttribute("Город", "г. ______")> _
    <Action("Город")> _
        Protected city As ReportLib.Attribute
    <ElementAttribute("Улица", "________________________")> _
    <Action("Улица")> _
    Protected line As ReportLib.Attribute
    <AMAAttribute(0, "Полный", "________________________")> _
    <Action("Полный", True)> _
    Protected address As ReportLib.Attribute

    <AMAAttribute(0, "Полный_новый", "________________________")> _
    <Action("Полный (новый формат)")> _
    Protected addressNew As ReportLib.Attribute

    Protected Sub EvalAddressies()

        Dim addr As String = StringUtils.Address(Me.zipCode.Value, Me.province.Value, Me.city.Value, Me.line.Value)
        Me.Value = addr
        address.Eval(addr)
        addressNew.Eval(StringUtils.Address(Me.zipCode.Value, String.Empty, Me.province.Value, Me.city.Value, Me.line.Value, True))

    End Sub
    ''' <summary>
    ''' Parameters fill the four components first, so the composed addresses are built from the
    ''' parameter values.
    ''' </summary>
    Protected Overrides Sub _Eval(ByVal context As Object)
        MyBase._Eval(context)
        Me.EvalAddressies()
    End Sub


    Public Sub New(ByVal name As String, ByVal kind As ElementKind, ByVal desc As String)
        MyBase.New(name, kind, desc)
    End Sub

End Class
#End If
