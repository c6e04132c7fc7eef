''' <summary>
''' Item for a quarterly property-inventory row. Opening is always allowed; it stores the target
''' plugin name and a key built as "LIEGID;JAHR;QUARTAL", e.g. "7;2021;3", in the session service,
''' and reports any error in a message box. SetStatus shows green "Abgeschlossen" when ABSCHLUSS is
''' True and red "Offen" otherwise, and touches nothing when Data is Nothing.
''' </summary>
Public Class SpLigItemViewModel
    Inherits BaseItemViewModel

    Public Sub New()

    End Sub

    Public Sub New(rowView As DataRowView)
        MyBase.New(rowView)
    End Sub

    Protected Overrides Sub OnOpenItem(param As Object)
        If Me.Data IsNot Nothing Then
            Try
                TORTERIO.SessionService.Set("RKVView_Plugin_Foreground", "Immobilienberichte")
                TORTERIO.SessionService.Set("LIGInv_ShowQuartal", Me.Data.Item("LIEGID").ToString & ";" & Me.Data.Item("JAHR").ToString & ";" & Me.Data.Item("QUARTAL").ToString)
            Catch ex As Exception
                MsgBox("Fehler beim Anzeigen des LIG Inventarisierung!" & vbCrLf & ex.ToString, MsgBoxStyle.Exclamation, "LIG Inventarisierung anzeigen...")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' A DBNull or missing ABSCHLUSS value is caught here and leaves the previous status text and
    ''' colour unchanged. Status is never set.
    ''' </summary>
    Public Overrides Sub SetStatus()
        Try
            If Me.Data IsNot Nothing Then
                If Me.Data.Item("ABSCHLUSS") = True Then
                    Me.StatusText = "Abgeschlossen"
                    Me.StatusColor = "#008000"
                Else
                    Me.StatusText = "Offen"
                    Me.StatusColor = "#FF0000"
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    Protected Overrides Function OnCanOpenItem(param As Object) As Boolean
        Return True
    End Function
End Class
