''' <summary>
''' Item for a waste record. SetStatus shows green "Quittiert" when column Quittiert equals True or
''' 1, otherwise red, then copies the column into Status, so a Boolean True gives Status -1. Text
''' and colour are set before Status, and any exception is swallowed, so a failed conversion leaves
''' the new text with the old Status. Opening is always allowed and stores the target plugin and
''' "rkv_id;jahr", e.g. "12;2020", in the session service.
''' </summary>
Public Class SpAbfallItemViewModel
    Inherits BaseItemViewModel

    Public Sub New()

    End Sub

    Public Sub New(rowView As DataRowView)
        MyBase.New(rowView)
    End Sub

    Public Overrides Sub SetStatus()
        Try
            If Me.Data IsNot Nothing Then
                If Me.Data.Item("Quittiert") = True OrElse Me.Data.Item("Quittiert") = 1 Then
                    Me.StatusText = "Quittiert"
                    Me.StatusColor = "#008000"
                Else
                    Me.StatusText = "nicht Quittiert"
                    Me.StatusColor = "#FF0000"
                End If

                Me.Status = Me.Data.Item("Quittiert")

            End If
        Catch ex As Exception

        End Try
    End Sub

    Protected Overrides Sub OnOpenItem(param As Object)
        If Me.Data IsNot Nothing Then
            Try
                TORTERIO.SessionService.Set("RKVView_Plugin_Foreground", "Abfallmanagement")
                TORTERIO.SessionService.Set("Abfall_ShowSummenEingabe", Me.Data.Item("rkv_id").ToString & ";" & Me.Data.Item("jahr").ToString)
            Catch ex As Exception
                MsgBox("Fehler beim Anzeigen des Abfalls!" & vbCrLf & ex.ToString, MsgBoxStyle.Exclamation, "Abfall anzeigen...")
            End Try
        End If
    End Sub


    Protected Overrides Function OnCanOpenItem(param As Object) As Boolean
        Return True
    End Function
End Class
