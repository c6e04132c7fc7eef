''' <summary>
''' Shows a tile that is done when Erledigt is true, else Offen, and opens its ID in Brandschutz.
''' </summary>
Public Class SpBrandschutzItemViewModel
    Inherits SpFlagItemViewModel

    Public Sub New(rowView As DataRowView)
        MyBase.New(rowView, "Erledigt", "Erledigt", "Offen", "Brandschutz", "Brandschutz_ShowMassnahme", "Brandschutzmaßnahme", "der Brandschutzmaßnahme")
    End Sub
End Class
