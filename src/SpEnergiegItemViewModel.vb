''' <summary>
''' Shows one data row as a list item: opening it stores two session values that bring the
''' external-input energy management plugin to the foreground and name the record to show. SetStatus
''' turns two completion flags into a status text and colour.
''' </summary>
Public Class SpEnergiegItemViewModel
    Inherits BaseItemViewModel

    Public Sub New()

    End Sub

    Public Sub New(rowView As DataRowView)
        MyBase.New(rowView)
    End Sub

    Protected Overrides Sub OnOpenItem(param As Object)
        If Me.Data IsNot Nothing Then
            Try
                ' The foreground key is written before the record key, so if building the record
                ' key fails, the foreground value is already set when the error box appears.
                TORTERIO.SessionService.Set("RKVView_Plugin_Foreground", "EnergiemangementExterneEingabe")
                ' The target record is passed as "EBB_ID;jahr".
                TORTERIO.SessionService.Set("EnergieEx_ShowZaehler", Me.Data.Item("EBB_ID").ToString & ";" & Me.Data.Item("jahr").ToString)
            Catch ex As Exception
                MsgBox("Fehler beim Anzeigen des Energiemangement Externe Eingabe!" & vbCrLf & ex.ToString, MsgBoxStyle.Exclamation, "Energiemangement Externe Eingabe anzeigen...")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Status is never set here and keeps its previous value, 0 for a new item.
    ''' </summary>
    Public Overrides Sub SetStatus()
        Try
            If Me.Data IsNot Nothing Then
                ' Both flags must be set. For example, BezAbgeschlossen True with abgeschlossen 0
                ' gives "Offen" in red. Any exception while reading or comparing is swallowed, so
                ' text and colour stay unchanged.
                If Me.Data.Item("BezAbgeschlossen") = True AndAlso (Me.Data.Item("abgeschlossen") = True OrElse Me.Data.Item("abgeschlossen") = 1) Then
                    Me.StatusText = "Abeschlossen"
                    Me.StatusColor = "#008000"
                Else
                    Me.StatusText = "Offen"
                    Me.StatusColor = "#FF0000"
                End If

            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Opening is always allowed. OnOpenItem does nothing when Data is Nothing.
    ''' </summary>
    Protected Overrides Function OnCanOpenItem(param As Object) As Boolean
        Return True
    End Function
End Class
