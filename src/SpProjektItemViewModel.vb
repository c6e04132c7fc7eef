''' <summary>
''' Shows a tile that is done when Abgeschlossen is true, else Offen, and opens its ID in
''' Projektmanagement.
''' </summary>
Public Class SpProjektItemViewModel
    Inherits SpFlagItemViewModel

    Public Sub New(rowView As DataRowView)
        MyBase.New(rowView, "Abgeschlossen", "Abgeschlossen", "Offen", "Projektmanagement", "Projekt_ShowProjekt", "Projekt", "des Projekts")
    End Sub
End Class
