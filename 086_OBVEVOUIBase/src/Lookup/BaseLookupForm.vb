' A Windows Forms base form for lookups: its overridable lookup state returns Nothing and
' SelectFirst does nothing until a subclass overrides them.
Imports GARTARO.Data
Imports GARTARO.Domain
Imports System.ComponentModel

Namespace Lookup
  Public Class BaseLookupForm
    Inherits System.Windows.Forms.Form

    Sub New()
      MyBase.New()
    End Sub

    Public Overridable ReadOnly Property BaseState() As ILookupState
      Get
        Return Nothing
      End Get
    End Property

    Public Overridable Sub SelectFirst()
    End Sub

  End Class


End Namespace
