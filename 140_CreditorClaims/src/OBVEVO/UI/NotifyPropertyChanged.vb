' Base class that raises PropertyChanged by property name so WPF bindings re-read that property.
Imports System.ComponentModel

Namespace OBVEVO.UI
Public Class NotifyPropertyChanged
	Implements INotifyPropertyChanged
	Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
	Protected Sub OnPropertyChanged(propertyName As String)
		RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
	End Sub
End Class
End Namespace
