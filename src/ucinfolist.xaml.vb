' WPF content control holding the calendar and the result list, both bound to an InfoListViewModel
' through DataContext. Selecting an appointment asks the view model for its detail item, a
' finished filter makes it update the calendar, and result list resizes are debounced by a timer
' before its view is refreshed.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports TORTERIO.Wpf.Controls

Public Class ucInfoList
    Inherits MahApps.Metro.Controls.MetroContentControl
    Private m_ViewModel As InfoListViewModel

    Public Shared BlurProperty As DependencyProperty = DependencyProperty.Register("Blur", GetType(Double), GetType(ucInfoList))
    Public Property Blur() As Double
        Get
            Return GetValue(BlurProperty)
        End Get
        Set(ByVal value As Double)
            SetValue(BlurProperty, value)
        End Set
    End Property

    Public Property ViewModel() As InfoListViewModel
        Get
            Return m_ViewModel
        End Get
        Set(ByVal value As InfoListViewModel)
            m_ViewModel = value
            ' Assigning the view model also makes it the DataContext, so the control's XAML
            ' bindings resolve against it.
            DataContext = m_ViewModel
        End Set
    End Property

    Private Sub Calender_SelectedAppointmentChanged(ByVal sender As Object, ByVal e As TORTERIO.Calendar.Calendar.SelectedAppointmentChangedEventArgs) Handles Calender.SelectedAppointmentChanged
        If e.Appointment IsNot Nothing Then
            e.DetailItem = ViewModel.GetInfoItem(e.Appointment.RefID, e.Appointment.Bereich)
        End If
    End Sub

    Private Sub Calender_SelectedDayChanged(ByVal sender As Object, ByVal e As TORTERIO.Calendar.Calendar.SelectedDayChangedEventArgs) Handles Calender.SelectedDayChanged

    End Sub

    ''' <summary>
    ''' A Windows Forms timer ticks on the UI thread and, with its default Interval, fires 100 ms
    ''' after the last restart.
    ''' </summary>
    Private WithEvents m_Timer As New Forms.Timer

    Private Sub ResultList_SizeChanged(ByVal sender As Object, ByVal e As System.Windows.SizeChangedEventArgs)
        ' Restarting on every size change means the refresh runs once, after resizing has paused
        ' for a full interval.
        m_Timer.Stop()
        m_Timer.Start()
    End Sub

    Private Sub m_Timer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_Timer.Tick
        Try
            m_Timer.Stop()
            ' An ItemsSource of Nothing yields no default view, so no refresh happens.
            Dim cv = CollectionViewSource.GetDefaultView(ResultList.ItemsSource)
            If cv IsNot Nothing Then
                cv.Refresh()
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub dvfFView_FilterCompleted(ByVal sender As Object, ByVal e As System.EventArgs) Handles dvfFView.FilterCompleted
        If ViewModel IsNot Nothing Then
            ViewModel.UpdateCalendar()
        End If
    End Sub
End Class
