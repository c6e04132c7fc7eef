''' <summary>
''' Shows a tile that is done when Erledigt is true, else Fällig, and opens its ID in Wartungen.
''' </summary>
Public Class SpWartungItemViewModel
    Inherits SpFlagItemViewModel

    Public Sub New(rowView As DataRowView)
        MyBase.New(rowView, "Erledigt", "Erledigt", "Fällig", "Wartungen", "Wartung_ShowWartung", "Wartung", "der Wartung")
    End Sub
End Class
