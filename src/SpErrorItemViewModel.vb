''' <summary>
''' The tile of the error row that LoadFilterData adds for a filter whose provider is not loaded.
''' It shows the error in red and has nothing to open: its open command is always disabled.
''' </summary>
Public Class SpErrorItemViewModel
    Inherits BaseItemViewModel

    Public Sub New(rowView As DataRowView)
        MyBase.New(rowView)
    End Sub

    Public Overrides Sub SetStatus()
        Me.Status = -1
        Me.StatusText = "Fehler: keine Daten gefunden"
        Me.StatusColor = "#FF0000"
    End Sub

    Protected Overrides Sub OnOpenItem(param As Object)

    End Sub

    Protected Overrides Function OnCanOpenItem(param As Object) As Boolean
        Return False
    End Function
End Class
