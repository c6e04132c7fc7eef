Public Class SpDocItemViewModel
    Inherits BaseItemViewModel

    Public Sub New(rowView As DataRowView)
        MyBase.New(rowView)
    End Sub

    Public Overrides Sub SetStatus()
        Try
            If Me.Data IsNot Nothing Then
                If Me.Data.Item("Freigegeben") = True Then
                    Me.Status = 1
                    Me.StatusText = "Freigegeben"
                    Me.StatusColor = "#008000"
                Else
                    Me.Status = 0
                    Me.StatusText = "nicht Freigegeben"
                    Me.StatusColor = "#FF0000"
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    Protected Overrides Sub OnOpenItem(param As Object)
        If Me.Data IsNot Nothing Then
            Try
                TORTERIO.SessionService.Set("RKVView_Plugin_Foreground", "Dokumentenmanagement")
                TORTERIO.SessionService.Set("Doc_ShowDokument", Me.Data.Item("ID").ToString)
            Catch ex As Exception
                MsgBox("Fehler beim Anzeigen des Dokuments!" & vbCrLf & ex.ToString, MsgBoxStyle.Exclamation, "Dokument anzeigen...")
            End Try
        End If
    End Sub

    Protected Overrides Function OnCanOpenItem(param As Object) As Boolean
        Return True
    End Function
End Class
