Imports GARTARO.Filters.Core

Namespace BO

    ''' <summary>
    ''' The filters each user saved for the lists (GARTARO.Filters UserFilter), kept in the
    ''' database (FilterStorage, one zipped set per user) instead of a file.
    ''' </summary>
    Public NotInheritable Class FilterStorageBO

        Private Sub New()
        End Sub

        Private Shared ReadOnly Property UserId As Guid
            Get
                Return If(AccessInspector.Instance Is Nothing, Guid.Empty, AccessInspector.Instance.User_Id)
            End Get
        End Property

        ''' <summary>Loads the signed-in user's filters; without saved ones the defaults stand.</summary>
        Public Shared Sub InitFilters()
            Dim data As Object = New BOQuery().Value("SELECT filters FROM FilterStorage WHERE user_id = @p0", UserId)
            UserFilter.Instance.FillStreamFromZippedBytes(TryCast(data, Byte()))
        End Sub

        ''' <summary>Saves the signed-in user's filters.</summary>
        Public Shared Sub SaveFilters()
            UserFilter.Instance.Serialize()
            Dim data As Byte() = UserFilter.Instance.ZippedBuffer
            BOQuery.InTransaction(Nothing,
                Sub(tr)
                    Dim query As New BOQuery(tr)
                    If query.Run("UPDATE FilterStorage SET filters = @p0 WHERE user_id = @p1", data, UserId) = 0 Then
                        query.Run("INSERT INTO FilterStorage (user_id, filters) VALUES (@p0, @p1)", UserId, data)
                    End If
                End Sub)
        End Sub

    End Class

End Namespace
