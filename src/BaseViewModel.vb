' Shared base for the view models: holds the module enum and raises PropertyChanged for a named
' property.
Imports TORTERIO.BLL
Imports TORTERIO.XMLStructure
Imports DataSearch.Core

Public MustInherit Class BaseViewModel
    Implements System.ComponentModel.INotifyPropertyChanged

    Public Enum ModulNames
        Auftrag = 0
        Energie = 1
        Recht = 2
        Abfall = 3
        Lieg = 4
    End Enum

    Public Const CombinedFilterText As String = "combined"

    '---------------------------------
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    Sub OnPropertyChanged(Name As String)
        Try
            ' Any exception thrown by a handler is swallowed here, so a failing subscriber does
            ' not break the setter that called this.
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(Name))
        Catch

        End Try
    End Sub


End Class
