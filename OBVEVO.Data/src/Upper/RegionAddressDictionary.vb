''' <summary>The region's OKATO code (the data-mart exposure and the creditor's bank requisites send it).</summary>
Partial Public Class RegionInfo

    Public ReadOnly Property OKATO As String
        Get
            Return RegionAddressDictionary.OkatoByCode(Code)
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return Name
    End Function

End Class

''' <summary>
''' The subjects of RegionAddressHelper with their OKATO codes (the data-mart exposure and the
''' creditor's bank requisites send the OKATO of a region code), and the code-to-name dictionary the
''' region lists bind to.
''' </summary>
Public NotInheritable Class RegionAddressDictionary

    Private Shared ReadOnly s_okato As String(,) = {
        {"01", "79"}, {"02", "80"}, {"03", "81"}, {"04", "84"}, {"05", "82"}, {"06", "26"}, {"07", "83"}, {"08", "85"},
        {"09", "91"}, {"10", "86"}, {"11", "87"}, {"12", "88"}, {"13", "89"}, {"14", "98"}, {"15", "90"}, {"16", "92"},
        {"17", "93"}, {"18", "94"}, {"19", "95"}, {"20", "96"}, {"21", "97"}, {"22", "01"}, {"23", "03"}, {"24", "04"},
        {"25", "05"}, {"26", "07"}, {"27", "08"}, {"28", "10"}, {"29", "11"}, {"30", "12"}, {"31", "14"}, {"32", "15"},
        {"33", "17"}, {"34", "18"}, {"35", "19"}, {"36", "20"}, {"37", "24"}, {"38", "25"}, {"39", "27"}, {"40", "29"},
        {"41", "30"}, {"42", "32"}, {"43", "33"}, {"44", "34"}, {"45", "37"}, {"46", "38"}, {"47", "41"}, {"48", "42"},
        {"49", "44"}, {"50", "46"}, {"51", "47"}, {"52", "22"}, {"53", "49"}, {"54", "50"}, {"55", "52"}, {"56", "53"},
        {"57", "54"}, {"58", "56"}, {"59", "57"}, {"60", "58"}, {"61", "60"}, {"62", "61"}, {"63", "36"}, {"64", "63"},
        {"65", "64"}, {"66", "65"}, {"67", "66"}, {"68", "68"}, {"69", "28"}, {"70", "69"}, {"71", "70"}, {"72", "71"},
        {"73", "73"}, {"74", "75"}, {"75", "76"}, {"76", "78"}, {"77", "45"}, {"78", "40"}, {"79", "99"}, {"83", "11 100"},
        {"86", "71 100"}, {"87", "77"}, {"89", "71 140"}, {"91", "35"}, {"92", "67"}, {"99", "55"}}

    Private Shared s_all As List(Of RegionInfo)

    Private Sub New()
    End Sub

    ''' <summary>Every subject, in the order of its code.</summary>
    Public Shared ReadOnly Property AllAddressRegion As List(Of RegionInfo)
        Get
            If s_all Is Nothing Then
                Dim list As New List(Of RegionInfo)
                For i As Integer = 0 To s_okato.GetLength(0) - 1
                    list.Add(RegionAddressHelper.GetRegionInfo(s_okato(i, 0)))
                Next
                s_all = list
            End If
            Return s_all
        End Get
    End Property

    ''' <summary>The names of the subjects by their codes.</summary>
    Public Shared ReadOnly Property AllAddressRegionDictionary As Dictionary(Of String, String)
        Get
            Return AllAddressRegion.ToDictionary(Function(region) region.Code, Function(region) region.Name)
        End Get
    End Property

    Friend Shared Function OkatoByCode(ByVal code As String) As String
        For i As Integer = 0 To s_okato.GetLength(0) - 1
            If s_okato(i, 0) = code Then Return s_okato(i, 1)
        Next
        Return String.Empty
    End Function

    Public Shared Function GetAllRegion() As List(Of RegionInfo)
        Return AllAddressRegion
    End Function

End Class
