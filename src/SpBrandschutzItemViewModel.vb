Public Class SpBrandschutzItemViewModel
    Inherits BaseItemViewModel

    Public Sub New(rowView As DataRowView)
        MyBase.New(rowView)
    End Sub

    Public Overrides Sub SetStatus()
        Try
            If Me.Data IsNot Nothing Then
                If Me.Data.Item("Erledigt") = True Then
                    Me.Status = 1
                    Me.StatusText = "Erledigt"
                    Me.StatusColor = "#008000"
                Else
                    Me.Status = 0
                    Me.StatusText = "Offen"
                    Me.StatusColor = "#FF0000"
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    Protected Overrides Sub OnOpenItem(param As Object)
        If Me.Data IsNot Nothing Then
            Try
                TORTERIO.SessionService.Set("RKVView_Plugin_Foreground", "Brandschutz")
                TORTERIO.SessionService.Set("Brandschutz_ShowMassnahme", Me.Data.Item("ID").ToString)
            Catch ex As Exception
                MsgBox("Fehler beim Anzeigen der Brandschutzmaßnahme!" & vbCrLf & ex.ToString, MsgBoxStyle.Exclamation, "Brandschutzmaßnahme anzeigen...")
            End Try
        End If
    End Sub

    Protected Overrides Function OnCanOpenItem(param As Object) As Boolean
        Return True
    End Function
End Class
