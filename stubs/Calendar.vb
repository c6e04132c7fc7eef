' Plain stand-in for the host program's WPF calendar (TORTERIO.Calendar): not a drawn calendar,
' but a list of the appointments in the month it shows, whose range it hands to its binding.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Namespace TORTERIO.Calendar

    Public Class Calendar
        Inherits ListBox

        Public Shared ReadOnly MinDateProperty As DependencyProperty = DependencyProperty.Register("MinDate", GetType(Date), GetType(Calendar))
        Public Shared ReadOnly MaxDateProperty As DependencyProperty = DependencyProperty.Register("MaxDate", GetType(Date), GetType(Calendar))

        ''' <summary>The first moment shown.</summary>
        Public Property MinDate As Date
            Get
                Return GetValue(MinDateProperty)
            End Get
            Set(value As Date)
                SetValue(MinDateProperty, value)
            End Set
        End Property

        ''' <summary>The last moment shown.</summary>
        Public Property MaxDate As Date
            Get
                Return GetValue(MaxDateProperty)
            End Get
            Set(value As Date)
                SetValue(MaxDateProperty, value)
            End Set
        End Property

        Public Event SelectedAppointmentChanged(sender As Object, e As SelectedAppointmentChangedEventArgs)
        Public Event SelectedDayChanged(sender As Object, e As SelectedDayChangedEventArgs)

        ''' <summary>Shows the current month once the calendar is loaded.</summary>
        Private Sub Calendar_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
            MinDate = Date.Today.AddDays(1 - Date.Today.Day)
            MaxDate = MinDate.AddMonths(1).AddTicks(-1)
        End Sub

        ''' <summary>Asks for the selected appointment's detail item and shows it as its tooltip.</summary>
        Protected Overrides Sub OnSelectionChanged(e As SelectionChangedEventArgs)
            MyBase.OnSelectionChanged(e)
            Dim args As New SelectedAppointmentChangedEventArgs(TryCast(SelectedItem, Appointment))
            RaiseEvent SelectedAppointmentChanged(Me, args)
            ToolTip = args.DetailItem
        End Sub

        Public Class SelectedAppointmentChangedEventArgs
            Inherits EventArgs

            Public Sub New(appointment As Appointment)
                Me.Appointment = appointment
            End Sub

            Public ReadOnly Property Appointment As Appointment
            Public Property DetailItem As Object
        End Class

        Public Class SelectedDayChangedEventArgs
            Inherits EventArgs
        End Class
    End Class

    Public Class Appointment
        Private ReadOnly m_Title As String
        Private ReadOnly m_Start As Date

        Public Sub New(title As String, start As Date, [end] As Date, bereich As String, brush As Brush, refID As String, tag As Object, data As Object)
            m_Title = title
            m_Start = start
            Me.Bereich = bereich
            Me.RefID = refID
        End Sub

        Public ReadOnly Property Bereich As String
        Public ReadOnly Property RefID As String

        Public Overrides Function ToString() As String
            Return m_Start.ToShortDateString & " " & m_Title
        End Function
    End Class

End Namespace
