' Item for an order row: status comes from the StatusNum column and runs through
' StatusTextConverter and AuftragStatusColorConverter to get the text and colour. Opening is
' always allowed; it stores the target plugin name and the row's ID in the session service and
' shows a message box on failure.
Imports TORTERIO.BLL

Public Class SpAuftragItemViewModel
    Inherits BaseItemViewModel

    Public Sub New()

    End Sub

    Public Sub New(rowView As DataRowView)
        MyBase.New(rowView)
    End Sub

    Public Overrides Sub SetStatus()
        Try
            If Me.Data IsNot Nothing Then
                Dim textConverter As New StatusTextConverter
                Dim colorConverter As New AuftragStatusColorConverter
                ' Status is assigned first so both converters get the same integer; if CInt fails,
                ' for example on DBNull, the catch below leaves text and colour at their earlier
                ' values.
                Me.Status = CInt(Me.Data.Item("StatusNum"))
                Me.StatusText = CStr(textConverter.Convert(Me.Status, Nothing, Nothing, Nothing))
                Me.StatusColor = colorConverter.Convert(Me.Status, Nothing, Nothing, Nothing).ToString
            End If
        Catch ex As Exception

        End Try
    End Sub

    Protected Overrides Sub OnOpenItem(param As Object)
        If Me.Data IsNot Nothing Then
            Try
                TORTERIO.SessionService.Set("RKVView_Plugin_Foreground", "Auftragsverwaltung")
                TORTERIO.SessionService.Set("Auftrag_SetAuftragEdit", Me.Data.Item("ID").ToString)
            Catch ex As Exception
                MsgBox("Fehler beim Anzeigen des Auftrags!" & vbCrLf & ex.ToString, MsgBoxStyle.Exclamation, "Auftrag anzeigen...")
            End Try
        End If
    End Sub

    Protected Overrides Function OnCanOpenItem(param As Object) As Boolean
        Return True
    End Function
End Class
