' Holds plain data for hardware identity and filter pairing: a named entry with a tag and four
' GUIDs grouped in a GuidSet, and a pair of named filters with a combined name.
Imports GARTARO.Filters.Core

Namespace CreditorClaims

    Public Class HardwareIdentifier

        Public Tag As String = String.Empty
        Public Identifiers As GuidSet = Nothing

#Region "Constructor"

        ''' <summary>
        ''' Leaves DisplayName and Identifiers as Nothing and Tag empty, so callers must set them
        ''' before use.
        ''' </summary>
        Public Sub New()

        End Sub

        Public Sub New(displayText As String, firstId As Guid, secondId As Guid, thirdId As Guid, fourthId As Guid, tagText As String)
            Me.DisplayName = displayText
            Identifiers = New GuidSet(firstId, secondId, thirdId, fourthId)
            Me.Tag = tagText
        End Sub

#End Region

        Public DisplayName As String
        ''' <summary>
        ''' String conversion shows the display name, and gives Nothing after the parameterless
        ''' constructor.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return DisplayName
        End Function

    End Class

    Public Class GuidSet

        Public FirstGuid, SecondGuid, ThirdGuid, FourthGuid As Guid
        Public Sub New(firstId As Guid, secondId As Guid, thirdId As Guid, fourthId As Guid)
            Me.FirstGuid = firstId
            Me.SecondGuid = secondId
            Me.ThirdGuid = thirdId
            Me.FourthGuid = fourthId
        End Sub

    End Class

    Public Class FilterPair
        Public Property First As NamedCustomDBFilter
        Public Property Second As NamedCustomDBFilter

        Public ReadOnly Property Name As String
            Get
                ' A missing First gives an empty name even when Second is set; otherwise the names
                ' join with a semicolon, e.g. A and B give "A;B".
                If First Is Nothing Then Return String.Empty
                If Second Is Nothing Then Return First.Name

                Return String.Join(";", First.Name, Second.Name)
            End Get
        End Property

    End Class
End Namespace
