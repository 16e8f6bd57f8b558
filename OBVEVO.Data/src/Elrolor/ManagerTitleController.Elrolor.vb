Imports GARTARO.NameDeclension.Core
Imports OBVEVO.Domain.Declension

Namespace ManagerProcedure.Controllers

    ''' <summary>
    ''' The manager's title in a procedure for the texts of messages and documents: the title the
    ''' procedure kind gives (ProcedureList.managertitle, else the one of its type, "конкурсный
    ''' управляющий"), for an acting manager "исполняющий обязанности конкурсного управляющего",
    ''' declined in the case asked for.
    ''' </summary>
    Public NotInheritable Class ManagerTitleController

        Private Sub New()
        End Sub

        Public Shared Function GetProcedureType(ByVal row As ManagerProcedureDS.ManagerProcedureRow) As DBCommon.ManagerProcedureType
            Return DBCommon.GetProcedureType(row.procedure_id)
        End Function

        Public Shared Function GetProcedureType(ByVal procedureId As Guid) As DBCommon.ManagerProcedureType
            Return DBCommon.GetProcedureType(procedureId)
        End Function

        ''' <summary>
        ''' The title of the procedure's manager. upperFirst: the text starts a sentence; withIO: an
        ''' acting manager (is_iomanager) is named "исполняющий обязанности …"; fullIO: those words
        ''' in full, else "и.о.".
        ''' </summary>
        Public Shared Function GetTitle(ByVal row As ManagerProcedureDS.ManagerProcedureRow, Optional ByVal padezh As Padezh = Padezh.Nominative,
                                        Optional ByVal upperFirst As Boolean = False, Optional ByVal withIO As Boolean = True,
                                        Optional ByVal fullIO As Boolean = True) As String
            Return GetTitle(row.procedure_id, withIO AndAlso IsActing(row), padezh, upperFirst, fullIO)
        End Function

        ''' <summary>The title of the manager of a procedure kind, acting (isIO) or not.</summary>
        Public Shared Function GetTitle(ByVal procedureId As Guid, ByVal isIO As Boolean, Optional ByVal padezh As Padezh = Padezh.Nominative,
                                        Optional ByVal upperFirst As Boolean = False, Optional ByVal fullIO As Boolean = True) As String
            Dim title As String = BaseTitle(procedureId)
            Dim text As String
            If Not isIO Then
                text = DeclensionUtils.GetTextToPadezh(title, padezh)
            ElseIf fullIO Then
                text = DeclensionUtils.GetTextToPadezh("исполняющий обязанности " & DeclensionUtils.GetTextToPadezh(title, Padezh.Genitive), padezh)
            Else
                text = "и.о. " & DeclensionUtils.GetTextToPadezh(title, Padezh.Genitive)
            End If
            Return If(upperFirst AndAlso text.Length > 0, Char.ToUpper(text(0)) & text.Substring(1), text)
        End Function

        ''' <summary>
        ''' "исполняющего обязанности " (in the case asked for, ending with a space unless withSpace
        ''' is false) when the procedure's manager is acting, else "".
        ''' </summary>
        Public Shared Function GetIO(ByVal row As ManagerProcedureDS.ManagerProcedureRow, Optional ByVal padezh As Padezh = Padezh.Nominative,
                                     Optional ByVal fullIO As Boolean = True, Optional ByVal withSpace As Boolean = True) As String
            If Not IsActing(row) Then Return String.Empty
            Dim text As String = If(fullIO, DeclensionUtils.GetTextToPadezh("исполняющий обязанности", padezh), "и.о.")
            Return If(withSpace, text & " ", text)
        End Function

        Private Shared Function IsActing(ByVal row As ManagerProcedureDS.ManagerProcedureRow) As Boolean
            Return Not row.Isis_iomanagerNull() AndAlso row.is_iomanager
        End Function

        Private Shared Function BaseTitle(ByVal procedureId As Guid) As String
            Dim procedure As ProcedureDS.ProcedureRow = BO.ProcedureBO.GetById(procedureId).Procedure.FirstOrDefault()
            If procedure IsNot Nothing AndAlso Not procedure.IsmanagertitleNull() AndAlso procedure.managertitle.Trim() <> String.Empty Then
                Return procedure.managertitle.Trim().ToLower()
            End If
            Return BO.ManagerProcedureBO.ManagerTitle(procedureId)
        End Function

    End Class

End Namespace
