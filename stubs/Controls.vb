' Plain stand-ins for the host program's WPF controls (TORTERIO.Wpf.Controls): a text filter for
' a DataView and a dialog window.
Imports System.Windows
Imports System.Windows.Controls
Imports Microsoft.Practices.Unity

Namespace TORTERIO.Wpf.Controls

    ''' <summary>Filters its View by the typed text on the view's "Filter" column.</summary>
    Public Class DataViewFilter
        Inherits TextBox

        Public Shared ReadOnly ViewProperty As DependencyProperty = DependencyProperty.Register("View", GetType(DataView), GetType(DataViewFilter))

        Public Property View As DataView
            Get
                Return GetValue(ViewProperty)
            End Get
            Set(value As DataView)
                SetValue(ViewProperty, value)
            End Set
        End Property

        Public Event FilterCompleted As EventHandler

        Protected Overrides Sub OnTextChanged(e As TextChangedEventArgs)
            MyBase.OnTextChanged(e)
            If View IsNot Nothing Then
                View.RowFilter = If(Text = "", "", "Filter LIKE '*" & Text.Replace("'", "''") & "*'")
                RaiseEvent FilterCompleted(Me, EventArgs.Empty)
            End If
        End Sub
    End Class

    ''' <summary>A dialog window around a view that the container builds.</summary>
    Public Class FDialog
        Inherits Window

        Public Property UIPart As Object

        Public Shared Function CreateDialog(Of T As FrameworkElement)(title As String, container As IUnityContainer) As FDialog
            Dim dialog As New FDialog With {.Title = title, .UIPart = container.Resolve(Of T)()}
            dialog.Content = dialog.UIPart
            Return dialog
        End Function
    End Class

End Namespace
