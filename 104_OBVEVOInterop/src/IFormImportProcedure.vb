' Declares what an import procedure form must provide: file-version and file-correctness warnings,
' a support-status query, and a per-manager debtor-count limit check with its matching warning,
' each warning optionally owned by a window.
Namespace OBVEVO.Interop
Public Interface IFormImportProcedure

    Sub ShowWarningMessageAboutFileVersionNotPreviewVersion(ByVal previewVersion As Version, Optional owner As IWin32Window = Nothing)

    Sub ShowWarningMessageAboutFileVersion(Optional owner As IWin32Window = Nothing)

    Function IsSupportActive() As Boolean

    Sub ShowWarningMessageAboutFileVersionNotCurrentVersion(Optional owner As IWin32Window = Nothing)

    Sub ShowWarningMessageAboutFileIncorrect(Optional owner As IWin32Window = Nothing)

    Function IsValidMaxDebtorCountByManager(ByVal managerId As Guid) As Boolean

    Sub ShowMaxDebtorCountReachedWarning(Optional owner As IWin32Window = Nothing)

End Interface
End Namespace
