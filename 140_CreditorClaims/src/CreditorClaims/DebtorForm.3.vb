' Declares Windows user32 entry points for the debtor form, used to get a window's system menu and
' change the enabled state of its items.
Imports OBVEVO.Data.CS
Imports OBVEVO.Common
Imports OBVEVO.UIBase
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal.Debtors

Namespace CreditorClaims
Partial Public Class DebtorForm
    Inherits System.Windows.Forms.Form
    Implements IExternalDebtor

    ''' <summary>
    ''' With p1 False, returns a handle to the system menu of the window whose handle is passed
    ''' first; True resets that menu to its default instead.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("user32")> Private Shared Function GetSystemMenu(ByVal dificationId As IntPtr, _
                                                                                        ByVal p1 As Boolean) As IntPtr
    End Function

    ''' <summary>
    ''' Takes the menu handle, then the item identifier or position in p1, then flag bits in
    ''' dificationId; returns the item's previous state, or -1 if the item is not found.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("user32")> Private Shared Function EnableMenuItem(ByVal ueInfoText As IntPtr, _
                                                                                        ByVal p1 As Integer, _
                                                                                        ByVal dificationId As Integer) _
                                                                                    As Integer
    End Function

End Class
End Namespace
