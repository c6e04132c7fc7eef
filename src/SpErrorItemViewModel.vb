''' <summary>
''' The tile of the error row that LoadFilterData adds for a filter whose provider is not loaded.
''' It shows the error in red and, like the fallback tile, has nothing to open.
''' </summary>
Public Class SpErrorItemViewModel
    Inherits DefaultViewModel

    Public Sub New(rowView As DataRowView)
        MyBase.New(rowView)
    End Sub

    Public Overrides Sub SetStatus()
        Me.Status = -1
        Me.StatusText = "Fehler: keine Daten gefunden"
        Me.StatusColor = "#FF0000"
    End Sub
End Class
