' Plain stand-ins for the host program's services (namespace TORTERIO): its log, its user
' properties and its session values, through which one module tells the host and another
' module what to show.
Imports System.Windows.Forms

Namespace TORTERIO

    Public Class LogHandler
        ''' <summary>Logs the error and shows it to the user.</summary>
        Public Shared Sub ShowError(source As Type, message As String, ex As Exception)
            LogError(source, message, ex)
            MessageBox.Show(message, source.Name, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Sub

        Public Shared Sub LogError(source As Type, message As String, ex As Exception)
            Console.Error.WriteLine(source.FullName & ": " & message & vbNewLine & ex.ToString)
        End Sub
    End Class

    ''' <summary>The host's user properties. None are kept here, so every key gives its default.</summary>
    Public Class PropertyService
        Public Shared Function [Get](Of T)(key As String, defaultValue As T) As T
            Return defaultValue
        End Function
    End Class

    ''' <summary>The host's session values: "RKVView_Plugin_Foreground" brings a module to the front,
    ''' the module's own key tells it which record to show.</summary>
    Public Class SessionService
        Private Shared ReadOnly m_Values As New Dictionary(Of String, Object)

        Public Shared Sub [Set](key As String, value As Object)
            m_Values(key) = value
        End Sub

        ''' <summary>What a module reads; Nothing for a key that was never set.</summary>
        Public Shared Function [Get](key As String) As Object
            Dim value As Object = Nothing
            m_Values.TryGetValue(key, value)
            Return value
        End Function
    End Class

End Namespace
