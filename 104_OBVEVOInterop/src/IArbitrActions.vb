' Declares a contract whose implementers supply one parameterless AddData action.
Imports OBVEVO.Arbitr

Namespace OBVEVO.Interop
Public Interface IArbitrActions

    Sub AddData()

End Interface
End Namespace
