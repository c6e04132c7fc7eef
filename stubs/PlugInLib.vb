' Plain stand-in for the host program's plug-in library (TORTERIO.PlugInLib): the host that
' creates the plug-ins is not rebuilt, only the members that the start page calls.
Imports System.Windows.Forms
Imports DataSearch.Core
Imports DRARALIOSecure

Namespace TORTERIO.PlugInLib

    ''' <summary>Base of a plug-in's page; the host hands it its PlugInManager.</summary>
    Public Class AbstractPlugInUC
        Inherits UserControl

        Public Property PlugInManager As PlugInManager
    End Class

    <AttributeUsage(AttributeTargets.Class)>
    Public Class PlugInInfoAttribute
        Inherits Attribute

        Public Sub New(name As String, flag As Boolean)
        End Sub
    End Class

    <AttributeUsage(AttributeTargets.Class)>
    Public Class SecurityInfoAttribute
        Inherits Attribute

        Public Sub New(name As String)
        End Sub
    End Class

    ''' <summary>The host's plug-ins: the search providers of the loaded modules, by name.</summary>
    Public Class PlugInManager
        Public Shared ReadOnly Property Instance As New PlugInManager

        Public ReadOnly Property SearchProviders As New Dictionary(Of String, ISearchProvider)
        Public ReadOnly Property SecurityProvider As New SecurityProvider
    End Class

    ''' <summary>The host's view of the security service: its signed-in user.</summary>
    Public Class SecurityProvider
        Public ReadOnly Property CurrentUser As DRARALIOUser
            Get
                Return DRARALIOSecurityProvider.CurrentUser
            End Get
        End Property
    End Class

    ''' <summary>The host's page header: it shows the title; the host's header buttons are not rebuilt.</summary>
    Public Class ucHeader
        Inherits Label

        Public Property Title As String
            Get
                Return Text
            End Get
            Set(value As String)
                Text = value
            End Set
        End Property

        Public Property ShowReports As Boolean
        Public Property ShowHelp As Boolean
        Public Property ShowReserve As Boolean
    End Class

End Namespace
