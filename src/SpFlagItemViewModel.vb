''' <summary>
''' A tile whose status is one yes/no column of the found row, done in green, else open in red,
''' and that opens the record by its ID in its module. Each such module's Sp*ItemViewModel names
''' its column, texts and keys.
''' </summary>
Public MustInherit Class SpFlagItemViewModel
    Inherits BaseItemViewModel

    Private ReadOnly m_FlagColumn As String
    Private ReadOnly m_DoneText As String
    Private ReadOnly m_OpenText As String
    Private ReadOnly m_Modul As String
    Private ReadOnly m_SessionKey As String
    Private ReadOnly m_ItemName As String
    Private ReadOnly m_ItemGenitive As String

    ''' <summary>
    ''' Data is assigned last: its setter runs SetStatus, which needs the names above.
    ''' </summary>
    Protected Sub New(rowView As DataRowView, flagColumn As String, doneText As String, openText As String, modul As String, sessionKey As String, itemName As String, itemGenitive As String)
        m_FlagColumn = flagColumn
        m_DoneText = doneText
        m_OpenText = openText
        m_Modul = modul
        m_SessionKey = sessionKey
        m_ItemName = itemName
        m_ItemGenitive = itemGenitive
        Me.Data = rowView
    End Sub

    Public Overrides Sub SetStatus()
        Try
            If Me.Data IsNot Nothing Then
                If Me.Data.Item(m_FlagColumn) = True Then
                    Me.Status = 1
                    Me.StatusText = m_DoneText
                    Me.StatusColor = "#008000"
                Else
                    Me.Status = 0
                    Me.StatusText = m_OpenText
                    Me.StatusColor = "#FF0000"
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    Protected Overrides Sub OnOpenItem(param As Object)
        If Me.Data IsNot Nothing Then
            Try
                TORTERIO.SessionService.Set("RKVView_Plugin_Foreground", m_Modul)
                TORTERIO.SessionService.Set(m_SessionKey, Me.Data.Item("ID").ToString)
            Catch ex As Exception
                MsgBox("Fehler beim Anzeigen " & m_ItemGenitive & "!" & vbCrLf & ex.ToString, MsgBoxStyle.Exclamation, m_ItemName & " anzeigen...")
            End Try
        End If
    End Sub

    Protected Overrides Function OnCanOpenItem(param As Object) As Boolean
        Return True
    End Function
End Class
