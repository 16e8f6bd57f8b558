' Builds the report element tree for a registry of claims grouped by building. ERegistryBuildings
' reads a RegistryBuildingsContext, fills the header attributes and appends one EBuilding per
' building entry, numbered from 1 in enumeration order. When each EBuilding is evaluated, it
' appends its creditor elements, then its claim elements, then its claim-history elements, and
' always one summary element last. Every child element stores its row object when constructed and
' copies that row's values into attributes only in _Eval, without reading the context argument it
' receives.
Imports AMA.SharpUtils
Imports OBVEVO.Reports.CS
Imports OBVEVO.Data.BO
Imports OBVEVO.Data
Imports OBVEVO.Common
Imports OBVEVO.Common.CS
''' <summary>
''' Root element with the tag and Value "registry_buildings"; its attributes are declared as fields
''' marked with ElementAttribute, which gives each one a name and a default.
''' </summary>
Public Class ERegistryBuildings
    Inherits CS.ReportLib.Element
    <CS.ReportLib.ElementAttribute("registry_date", "")>
    Protected registrydate As CS.ReportLib.Attribute
    <CS.ReportLib.ElementAttribute("close_date", "")>
    Protected closedate As CS.ReportLib.Attribute
    <CS.ReportLib.ElementAttribute("manager_name", "")>
    Protected managername As CS.ReportLib.Attribute
    ''' <summary>
    ''' Unlike the other attributes, this one has a non-empty default made of underscores, which
    ''' stays in place when Eval is not called with a value.
    ''' </summary>
    <CS.ReportLib.ElementAttribute("old_holder_name", "________________________")>
    Protected oldholdername As CS.ReportLib.Attribute
    <CS.ReportLib.ElementAttribute("old_holder_name_short", "")>
    Protected oldholdernameshort As CS.ReportLib.Attribute
    <CS.ReportLib.ElementAttribute("is_old_holder", "")>
    Protected isoldholder As CS.ReportLib.Attribute
    <CS.ReportLib.ElementAttribute("procedure_type", "")>
    Protected procedure_type As CS.ReportLib.Attribute
    <CS.ReportLib.ElementAttribute("is_extract", "")>
    Protected isextract As CS.ReportLib.Attribute
    <CS.ReportLib.ElementAttribute("creditorname", "")>
    Protected creditorname As CS.ReportLib.Attribute
    Public Sub New()
        MyBase.New("registry_buildings", CS.ReportLib.ElementKind.Element, _
            "Реестр требований о передаче жилых помещений")
        Value = "registry_buildings"
    End Sub


    Protected Overrides Sub _Eval(ByVal context As Object)
        Dim c As RegistryBuildingsContext = context
        ' Date.MinValue means the registry date is unset, and then the attribute keeps its empty
        ' default; the month name comes from the current culture.
        If c.RegistryDate <> Date.MinValue Then registrydate.Eval(c.RegistryDate.ToString("d MMMM yyyy г."))
        Dim ProcId As System.Guid = c.ProcedureId
        ' The code expects the procedure to exist, because it reads row 0 of the result without
        ' checking the row count.
        Dim ProcedureO As ProcedureDS.ProcedureRow = ProcedureBO.GetById(c.ProcedureId, Nothing, Nothing).Procedure(0)
        ' When the procedure has a parent, ProcId becomes the parent id, so the close-date check
        ' and procedure_type both use the parent rather than the procedure itself.
        If Not ProcedureO.Isparent_idNull Then ProcId = ProcedureO.parent_id
        
        ' The close date is printed only when it is set and the resolved id matches neither of the
        ' two ExternalManagement guids; if it matches either one, the attribute stays empty.
        If Not (Date.Equals(c.CloseDate, Date.MinValue)) AndAlso _
                ProcId <> DBCommon.GetGuid(DBCommon.ManagerProcedureType.ExternalManagement) AndAlso _
                ProcId <> DBCommon.GetGuid(DBCommon.ManagerProcedureType.ExternalManagementNew) _
                Then _
                closedate.Eval(c.CloseDate.ToString("d MMMM yyyy г."))

        ' The manager name and the short old-holder name are assigned through Value rather than
        ' Eval; oldholdername and oldholdernameshort both receive the same OldHolderName.
        managername.Value = c.ManagerName
        oldholdername.Eval(c.OldHolderName)
        oldholdernameshort.Value = c.OldHolderName
        isoldholder.Eval(c.IsOldHolder)
        isextract.Eval(c.IsExtract)
        creditorname.Eval(c.CreditorName)

        ' This is the resolved id as text, so it is the parent's id when one exists.
        procedure_type.Eval(ProcId.ToString)

        ' Buildings are numbered from 1 in the order BuildingsRegistryData enumerates them; the
        ' number becomes the EBuilding's index attribute.
        Dim i As Integer = 1


        For Each building As BuildingRegistryData In c.Registry.BuildingsRegistryData
            AppendChild(New EBuilding(building, i))
            i += 1
        Next
    End Sub

End Class

''' <summary>
''' One building section, built from a BuildingRegistryData that its parent passes in.
''' </summary>
Public Class EBuilding
    Inherits CS.ReportLib.Element
    Private me_ As BuildingRegistryData
    Private idx As Integer
    Private reg_date As DateTime

    <CS.ReportLib.ElementAttribute("name", "")>
    Protected buildingname As CS.ReportLib.Attribute
    <CS.ReportLib.ElementAttribute("address", "")>
    Protected address As CS.ReportLib.Attribute
    <CS.ReportLib.ElementAttribute("number", "")>
    Protected number As CS.ReportLib.Attribute
    <CS.ReportLib.ElementAttribute("nameaddress", "")>
    Protected nameaddress As CS.ReportLib.Attribute
    <CS.ReportLib.ElementAttribute("index", "")>
    Protected index As CS.ReportLib.Attribute
    ''' <summary>
    ''' Inside this constructor, the parameter index hides the attribute field of the same name, so
    ''' it is stored in idx and only written to the index attribute in _Eval.
    ''' </summary>
    Public Sub New(ByVal building As BuildingRegistryData, ByVal index As Integer)
        MyBase.New("building", CS.ReportLib.ElementKind.Element)
        Me.me_ = building
        Me.idx = index
    End Sub

    Protected Overrides Sub _Eval(ByVal context As Object)
        buildingname.Value = me_.BuildingRow.name
        address.Value = me_.BuildingRow.fulladdress
        number.Eval(me_.BuildingRow.number)
        ' nameaddress starts as the bare name and gets the address appended below.
        nameaddress.Value = me_.BuildingRow.name
        index.Eval(idx)

        ' The emptiness check looks at address, but the text appended is fulladdress; with a
        ' non-empty address the result is "<name>, <fulladdress>".
        If Not String.IsNullOrEmpty(me_.BuildingRow.address) Then
            nameaddress.Value &= ", " & me_.BuildingRow.fulladdress
        End If

        ' The order of the children below sets the output order: creditors, claims, history, then
        ' one summary.
        For Each creditor As BuildingCreditorRow In me_.GetCreditorRows()
            AppendChild(New ECreditorBuildings(creditor))
        Next
        For Each claim As BuildingClaimRow In me_.GetClaimRows()
            AppendChild(New EClaimBuildings(claim))
        Next
        For Each claim_h As ClaimHistoryBuildingRow In me_.GetHistoryRows()
            ' History rows also receive the BuildingRow, because their creditor and claim numbers
            ' are prefixed with the building number.
            AppendChild(New EClaimHistoryBuildings(claim_h, me_.BuildingRow))
        Next
        ' Totals come already computed from GetSummary; this element only passes them on.
        AppendChild(New EBuildingSummary(me_.GetSummary))
    End Sub
End Class

''' <summary>
''' One creditor line of a building; every attribute is copied directly from the row, with no
''' checks.
''' </summary>
Public Class ECreditorBuildings
    Inherits CS.ReportLib.Element

    Private me_ As BuildingCreditorRow

    <CS.ReportLib.ElementAttribute("num_line", "")>
    Protected num_line As CS.ReportLib.Attribute
    <CS.ReportLib.ElementAttribute("date", "")>
    Protected reg_date As CS.ReportLib.Attribute
    <CS.ReportLib.ElementAttribute("number", "")>
    Protected number As CS.ReportLib.Attribute
    <CS.ReportLib.ElementAttribute("name", "")>
    Protected creditor_name As CS.ReportLib.Attribute
    <CS.ReportLib.ElementAttribute("requisites", "")>
    Protected requisites As CS.ReportLib.Attribute
    <CS.ReportLib.ElementAttribute("reg_address", "")>
    Protected regaddress As CS.ReportLib.Attribute
    <CS.ReportLib.ElementAttribute("post_address", "")>
    Protected postaddress As CS.ReportLib.Attribute
    <CS.ReportLib.ElementAttribute("bankaccount", "")>
    Protected bankaccount As CS.ReportLib.Attribute
    <CS.ReportLib.ElementAttribute("change_grounds", "")>
    Protected changegrounds As CS.ReportLib.Attribute
    <CS.ReportLib.ElementAttribute("show", "")>
    Protected show As CS.ReportLib.Attribute

    Public Sub New(ByVal creditor As BuildingCreditorRow)
        MyBase.New("buildingcreditor", CS.ReportLib.ElementKind.Element)
        Me.me_ = creditor
    End Sub

    Protected Overrides Sub _Eval(ByVal context As Object)
        ' Line number and number are taken as the row's string forms, while EClaimBuildings passes
        ' the numeric LineNumber.
        num_line.Eval(me_.LineNumberStr)
        reg_date.Eval(me_.DateIn)
        number.Eval(me_.NumberStr)
        creditor_name.Eval(me_.Name)
        requisites.Eval(me_.Requisites)
        regaddress.Eval(me_.RegAddress)
        postaddress.Eval(me_.PostAddress)
        bankaccount.Eval(me_.BankAccount)
        changegrounds.Eval(me_.ChangeGrounds)
        show.Eval(me_.Show)
    End Sub

End Class

''' <summary>
''' One claim line of a building; its values are copied from the claim row, and the paid and
''' remaining sums are taken as preformatted strings.
''' </summary>
Public Class EClaimBuildings
    Inherits CS.ReportLib.Element

    Private me_ As BuildingClaimRow
    <CS.ReportLib.ElementAttribute("num_line", "")>
    Protected num_line As CS.ReportLib.Attribute
    <CS.ReportLib.ElementAttribute("date", "")>
    Protected reg_date As CS.ReportLib.Attribute
    <CS.ReportLib.ElementAttribute("creditor_number", "")>
    Protected creditor_number As CS.ReportLib.Attribute
    <CS.ReportLib.ElementAttribute("number", "")>
    Protected number As CS.ReportLib.Attribute
    <CS.ReportLib.ElementAttribute("grounds", "")>
    Protected grounds As CS.ReportLib.Attribute
    <CS.ReportLib.ElementAttribute("building_info", "")>
    Protected building_info As CS.ReportLib.Attribute
    <CS.ReportLib.ElementAttribute("building_sum_paid", "")>
    Protected building_sum_paid As CS.ReportLib.Attribute
    <CS.ReportLib.ElementAttribute("building_sum_rest", "")>
    Protected building_sum_rest As CS.ReportLib.Attribute
    <CS.ReportLib.ElementAttribute("reason", "")>
    Protected reason As CS.ReportLib.Attribute
    <CS.ReportLib.ElementAttribute("change_grounds", "")>
    Protected changegrounds As CS.ReportLib.Attribute
    <CS.ReportLib.ElementAttribute("show", "")>
    Protected show As CS.ReportLib.Attribute
    Public Sub New(ByVal claim As BuildingClaimRow)
        MyBase.New("buildingclaim", CS.ReportLib.ElementKind.Element)
        Me.me_ = claim
    End Sub

    Protected Overrides Sub _Eval(ByVal context As Object)

        num_line.Eval(me_.LineNumber)
        reg_date.Eval(me_.DateIn)
        creditor_number.Eval(me_.CreditorNumberStr)
        number.Eval(me_.NumberStr)
        grounds.Eval(me_.Grounds)
        building_info.Eval(me_.BuildingInfo)
        building_sum_paid.Eval(me_.SumPaidStr)
        building_sum_rest.Eval(me_.SumRestStr)
        reason.Eval(me_.Reason)
        changegrounds.Eval(me_.ChangeGrounds)
        show.Eval(me_.Show)
    End Sub
End Class

''' <summary>
''' One claim-history line; its identifiers are built from the building's number and the row's own
''' numbers.
''' </summary>
Public Class EClaimHistoryBuildings
    Inherits CS.ReportLib.Element

    Private me_ As ClaimHistoryBuildingRow
    Private building As BuildingDS.BuildingRow

    <CS.ReportLib.ElementAttribute("num_line", "")>
    Protected num_line As CS.ReportLib.Attribute
    <CS.ReportLib.ElementAttribute("creditor_number", "")>
    Protected creditor_number As CS.ReportLib.Attribute
    <CS.ReportLib.ElementAttribute("claim_number", "")>
    Protected claim_number As CS.ReportLib.Attribute
    <CS.ReportLib.ElementAttribute("date_in", "")>
    Protected date_in As CS.ReportLib.Attribute
    <CS.ReportLib.ElementAttribute("ret_date", "")>
    Protected ret_date As CS.ReportLib.Attribute
    <CS.ReportLib.ElementAttribute("ret_grounds", "")>
    Protected ret_grounds As CS.ReportLib.Attribute
    <CS.ReportLib.ElementAttribute("exclude_date", "")>
    Protected exclude_date As CS.ReportLib.Attribute
    <CS.ReportLib.ElementAttribute("exclude_grounds", "")>
    Protected exclude_grounds As CS.ReportLib.Attribute
    <CS.ReportLib.ElementAttribute("change_grounds", "")>
    Protected change_grounds As CS.ReportLib.Attribute
    <CS.ReportLib.ElementAttribute("show", "")>
    Protected show As CS.ReportLib.Attribute

    Public Sub New(ByVal row As ClaimHistoryBuildingRow, ByVal building As BuildingDS.BuildingRow)
        MyBase.New("buildingclaimhistory", CS.ReportLib.ElementKind.Element)
        Me.me_ = row
        Me.building = building
    End Sub

    Protected Overrides Sub _Eval(ByVal context As Object)
        ' Zero or negative line numbers leave num_line at its empty default.
        If me_.LineNumber > 0 Then
            num_line.Eval(me_.LineNumber)
        End If
        ' Without group numbers, the creditor number is "<building>.<creditor>" (building 3 and
        ' creditor 7 give "3.7"); if group numbers are present, they are used exactly as given.
        If String.IsNullOrEmpty(me_.GroupCreditorNumbers) Then
            creditor_number.Eval(String.Format("{0}.{1}", building.number, me_.CreditorNumber))
        Else
            creditor_number.Eval(me_.GroupCreditorNumbers)
        End If

        ' The claim number always gets the building prefix; building 3 and claim 12 give "3.12".
        claim_number.Eval(String.Format("{0}.{1}", building.number, me_.ClaimNumber))
        ' For excluded entries, the entry date and the retainment date and grounds stay at their
        ' empty defaults.
        If Not me_.IsExclude Then
            date_in.Eval(me_.DateIn)
            ret_date.Eval(me_.RetainmentDate)
            ret_grounds.Eval(me_.RetainmentGrounds)
        End If

        ' The exclusion date and grounds are checked separately from IsExclude: the date is
        ' printed only when it is not MinValue, and the grounds only when they are non-empty.
        If me_.ExcludeDate <> Date.MinValue Then exclude_date.Eval(me_.ExcludeDate)
        If Not String.IsNullOrEmpty(me_.ExcludeGrounds) Then exclude_grounds.Eval(me_.ExcludeGrounds)
        change_grounds.Eval(me_.ChangeGrounds)
        show.Eval(me_.Show)
    End Sub
End Class

''' <summary>
''' Per-building totals row; it copies the counts and the preformatted sums from a
''' BuildingRegistrySummary.
''' </summary>
Public Class EBuildingSummary
    Inherits CS.ReportLib.Element

    Private me_ As BuildingRegistrySummary

    <CS.ReportLib.ElementAttribute("creditor_count", "")>
    Protected creditor_count As CS.ReportLib.Attribute
    <CS.ReportLib.ElementAttribute("claim_count", "")>
    Protected claim_count As CS.ReportLib.Attribute
    <CS.ReportLib.ElementAttribute("sum_paid", "")>
    Protected sum_paid As CS.ReportLib.Attribute
    <CS.ReportLib.ElementAttribute("sum_rest", "")>
    Protected sum_rest As CS.ReportLib.Attribute
    <CS.ReportLib.ElementAttribute("excluded_count", "")>
    Protected excluded_count As CS.ReportLib.Attribute
    <CS.ReportLib.ElementAttribute("paidoff_count", "")>
    Protected paidoff_count As CS.ReportLib.Attribute
    Public Sub New(ByVal summary As BuildingRegistrySummary)
        MyBase.New("buildingsummary", CS.ReportLib.ElementKind.Element)
        Me.me_ = summary
    End Sub

    Protected Overrides Sub _Eval(ByVal context As Object)
        creditor_count.Eval(me_.CreditorCount)
        claim_count.Eval(me_.ClaimCount)
        sum_paid.Eval(me_.SumPaidStr)
        sum_rest.Eval(me_.SumRestStr)
        excluded_count.Eval(me_.ExcludedClaimCount)
        paidoff_count.Eval(me_.PaidOffClaimCount)
    End Sub

End Class
