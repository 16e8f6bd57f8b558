' Declares two parameterless delegates: one returns nothing, the other a Boolean.
Namespace OBVEVO.UI

    Public Delegate Sub ChangeCurrentItem()
    Public Delegate Function CheckEnabled() As Boolean

End Namespace
