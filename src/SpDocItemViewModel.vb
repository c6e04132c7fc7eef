''' <summary>
''' Shows a tile that is done when Freigegeben is true and opens its ID in Dokumentenmanagement.
''' </summary>
Public Class SpDocItemViewModel
    Inherits SpFlagItemViewModel

    Public Sub New(rowView As DataRowView)
        MyBase.New(rowView, "Freigegeben", "Freigegeben", "nicht Freigegeben", "Dokumentenmanagement", "Doc_ShowDokument", "Dokument", "des Dokuments")
    End Sub
End Class
