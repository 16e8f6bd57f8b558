Imports System.IO
Imports System.Xml
Imports OBVEVO.Common.CS.USettings

''' <summary>
''' The release steps that rewrite the columns of the grid layouts saved in the user's settings file.
''' </summary>
Public Class SettingsUpdateTests

    ''' <summary>
    ''' The settings file as UserSettings.Save writes it on .NET, holding the given columns (layout, field, position):
    ''' DataSet.WriteXml there starts the file with the XML declaration, which Mono's leaves out.
    ''' </summary>
    Private Shared Function SettingsFile(ParamArray columns As Object()()) As XmlDocument
        Dim settings As New DSSettings()
        For Each column In columns
            Dim row As DataRow = settings.Tables("DColumnSettings").NewRow()
            row("key_grid") = column(0)
            row("field") = column(1)
            row("visibleIndex") = column(2)
            settings.Tables("DColumnSettings").Rows.Add(row)
        Next
        Dim text As New StringWriter()
        settings.WriteXml(text, XmlWriteMode.IgnoreSchema)
        Dim document As New XmlDocument()
        document.LoadXml("<?xml version=""1.0"" standalone=""yes""?>" & text.ToString())
        Return document
    End Function

    ''' <summary>"layout field position" of each column left in the file.</summary>
    Private Shared Function ColumnsOf(document As XmlDocument) As List(Of String)
        Return document.GetElementsByTagName("DColumnSettings", document.DocumentElement.NamespaceURI).Cast(Of XmlElement)().Select(
            Function(c) String.Join(" ", {"key_grid", "field", "visibleIndex"}.Select(Function(name) c(name, c.NamespaceURI).InnerText))).ToList()
    End Function

    <Fact>
    Public Sub AStepRemovesItsDroppedColumnFromEveryLayout()
        Dim document = SettingsFile({"RegistryClaimBuildings grid.u.a", "name", 0}, {"RegistryClaimBuildings grid.u.a", "canvote", 1},
                                    {"RegistryClaimBuildings grid.u.b", "canvote", 0}, {"RegistryClaimBuildings grid.u.b", "name", 1})
        Dim release As New UpdateUserSetting2619()
        release.Init(document)
        release.Update("RegistryClaimBuildings grid")
        Assert.Equal({"RegistryClaimBuildings grid.u.a name 0", "RegistryClaimBuildings grid.u.b name 1"}, ColumnsOf(document))
    End Sub

    <Fact>
    Public Sub TheIncludeStepMovesOnlyTheColumnsOfTheLayoutHoldingInclude()
        Dim document = SettingsFile({"RegistryClaim grid.u.a", "name", 0}, {"RegistryClaim grid.u.a", "include", 1}, {"RegistryClaim grid.u.a", "sum", 2},
                                    {"RegistryClaim grid.u.b", "name", 0}, {"RegistryClaim grid.u.b", "include", 1})
        Dim release As New UpdateUserSetting2410()
        release.Init(document)
        release.Update("RegistryClaim grid")
        Assert.Equal({"RegistryClaim grid.u.a name 0", "RegistryClaim grid.u.a include 2", "RegistryClaim grid.u.a sum 3",
                      "RegistryClaim grid.u.b name 0", "RegistryClaim grid.u.b include 2"}, ColumnsOf(document))
    End Sub

End Class
