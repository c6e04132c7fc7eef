''' <summary>
''' Item for a legal-register row. SetStatus copies the Quittiert column into Status first and
''' counts only -1 as acknowledged (green), so 1 and 0 both show red "nicht Quittiert"; a Boolean
''' True column converts to -1 in VB and passes. Opening is always allowed; it stores the plugin
''' name and the row's id in the session service and shows a message box on errors.
''' </summary>
Public Class SpRechteItemViewModel
    Inherits BaseItemViewModel

    Public Sub New()

    End Sub

    Public Sub New(rowView As DataRowView)
        MyBase.New(rowView)
    End Sub

    Protected Overrides Sub OnOpenItem(param As Object)
        If Me.Data IsNot Nothing Then
            Try
                TORTERIO.SessionService.Set("RKVView_Plugin_Foreground", "Umweltmanagement")
                TORTERIO.SessionService.Set("Umw_ShowRechtsregister", Me.Data.Item("id").ToString)
            Catch ex As Exception
                MsgBox("Fehler beim Anzeigen des Rechtes!" & vbCrLf & ex.ToString, MsgBoxStyle.Exclamation, "Recht anzeigen...")
            End Try
        End If
    End Sub

    Public Overrides Sub SetStatus()
        Try
            If Me.Data IsNot Nothing Then
                Me.Status = Me.Data.Item("Quittiert")
                If Me.Status = -1 Then
                    Me.StatusText = "Quittiert"
                    Me.StatusColor = "#008000"
                Else
                    Me.StatusText = "nicht Quittiert"
                    Me.StatusColor = "#FF4242"
                End If

            End If
        Catch ex As Exception

        End Try
    End Sub

    Protected Overrides Function OnCanOpenItem(param As Object) As Boolean
        Return True
    End Function
End Class
