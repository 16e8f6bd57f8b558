Imports System.Windows.Input

Namespace A
'Команда работы со списками требований
' * взявший ее объект должен реализовывать интерфейс IArbitrManagerClaims
Public Class ClaimsCommand
	Inherits RoutedCommand

End Class
End Namespace
