' WPF tile that shows one module entry of the start page list for a DataRowView in its
' DataContext. On Loaded, the Modul column picks a template from ModulTemplate.xaml and a matching
' item view model, which becomes the DataContext of ccModulContent. When that view model derives
' from BaseItemViewModel, its status values are written back into the same row. ModulContent and
' ModulContentDataContext are dependency properties, so bindings and styles can set them as well
' as code.
Imports System.Windows
Imports System.Windows.Controls
Imports System.ComponentModel
Imports System.Data

Public Class ucInfoItem
    ''' <summary>
    ''' Registered without metadata, so the default is Nothing; the wrapper below only forwards to
    ''' GetValue and SetValue, and bindings go through the registration, not the wrapper.
    ''' </summary>
    Public Shared ModulContentProperty As DependencyProperty = DependencyProperty.Register("ModulContent", GetType(UIElement), GetType(ucInfoItem))
    Public Property ModulContent() As UIElement
        Get
            Return GetValue(ModulContentProperty)
        End Get
        Set(ByVal value As UIElement)
            SetValue(ModulContentProperty, value)
        End Set
    End Property

    Public Shared ModulContentDataContextProperty As DependencyProperty = DependencyProperty.Register("ModulContentDataContext", GetType(Object), GetType(ucInfoItem))
    Public Property ModulContentDataContext() As Object
        Get
            Return GetValue(ModulContentDataContextProperty)
        End Get
        Set(ByVal value As Object)
            SetValue(ModulContentDataContextProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Without metadata its default value is 0.0.
    ''' </summary>
    Public Shared BlurProperty As DependencyProperty = DependencyProperty.Register("Blur", GetType(Double), GetType(ucInfoItem))
    Public Property Blur() As Double
        Get
            Return GetValue(BlurProperty)
        End Get
        Set(ByVal value As Double)
            SetValue(BlurProperty, value)
        End Set
    End Property

    Private Sub ucInfoItem_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A tile whose DataContext is not a row view is left untouched; Loaded can fire again when
        ' the tile re-enters the visual tree, which repeats the whole selection.
        If Not Me.DataContext Is Nothing AndAlso TypeOf Me.DataContext Is DataRowView Then
            Dim xdr As DataRowView = CType(Me.DataContext, DataRowView)
            Dim xResource As New ResourceDictionary
            ' The relative URI points at the template file inside the StartPage assembly; a key
            ' missing there yields Nothing from the indexer, and DirectCast then leaves
            ' ModulContent as Nothing.
            xResource.Source = New Uri("/StartPage;component/Templates/ModulTemplate.xaml", UriKind.RelativeOrAbsolute)
            ' Both sides are lowercased, so the match ignores case: a Modul value of "BRANDSCHUTZ"
            ' becomes "brandschutz" and selects the Brandschutz branch, while any unlisted value
            ' reaches Case Else.
            Select Case xdr.Item("Modul").ToString.ToLower
                Case "Auftragsverwaltung".ToLower
                    ModulContent = DirectCast(xResource("AuftragModul"), UIElement)
                    ' Each view model is built from ModulContentDataContext, not from the row in
                    ' DataContext; CType gives Nothing when that property is unset and raises an
                    ' exception when it holds anything other than a DataRowView.
                    ccModulContent.DataContext = New SpAuftragItemViewModel(CType(ModulContentDataContext, DataRowView))
                Case "Abfallmanagement".ToLower
                    ModulContent = DirectCast(xResource("AbfallModul"), UIElement)
                    ccModulContent.DataContext = New SpAbfallItemViewModel(CType(ModulContentDataContext, DataRowView))
                Case "EnergiemanagementExterneEingabe".ToLower
                    ModulContent = DirectCast(xResource("EnergieExtModul"), UIElement)
                    ccModulContent.DataContext = New SpEnergiegItemViewModel(CType(ModulContentDataContext, DataRowView))
                Case "ImmoReports".ToLower
                    ModulContent = DirectCast(xResource("ImmoModul"), UIElement)
                    ccModulContent.DataContext = New SpLigItemViewModel(CType(ModulContentDataContext, DataRowView))
                Case "Rechtemanagement".ToLower
                    ModulContent = DirectCast(xResource("RechtModul"), UIElement)
                    ccModulContent.DataContext = New SpRechteItemViewModel(CType(ModulContentDataContext, DataRowView))
                Case "Brandschutz".ToLower
                    ModulContent = DirectCast(xResource("BrandModul"), UIElement)
                    ccModulContent.DataContext = New SpBrandschutzItemViewModel(CType(ModulContentDataContext, DataRowView))
                Case "Dokumentenmanagement".ToLower
                    ModulContent = DirectCast(xResource("DocModul"), UIElement)
                    ccModulContent.DataContext = New SpDocItemViewModel(CType(ModulContentDataContext, DataRowView))
                Case "Projektmanagement".ToLower
                    ModulContent = DirectCast(xResource("ProjektModul"), UIElement)
                    ccModulContent.DataContext = New SpProjektItemViewModel(CType(ModulContentDataContext, DataRowView))
                Case "Alarmierungsmanagement".ToLower
                    ModulContent = DirectCast(xResource("AlarmModul"), UIElement)
                    ccModulContent.DataContext = New SpAlarmItemViewModel(CType(ModulContentDataContext, DataRowView))

                Case "Wartungen".ToLower
                    ModulContent = DirectCast(xResource("WartungModul"), UIElement)
                    ccModulContent.DataContext = New SpWartungItemViewModel(CType(ModulContentDataContext, DataRowView))
                Case "ErrorModul".ToLower
                    ModulContent = DirectCast(xResource("ErrorModul"), UIElement)
                    ccModulContent.DataContext = New SpErrorItemViewModel(CType(ModulContentDataContext, DataRowView))
                Case Else
                    ModulContent = DirectCast(xResource("DefaultModul"), UIElement)
                    ccModulContent.DataContext = New DefaultViewModel(CType(ModulContentDataContext, DataRowView))
            End Select
            ' Only BaseItemViewModel descendants carry a status; for them Status, StatusText and
            ' StatusColor are copied into the row, so anything bound to the row shows the values
            ' the view model computed.
            If ccModulContent.DataContext IsNot Nothing And TypeOf (ccModulContent.DataContext) Is BaseItemViewModel Then
                xdr.Item("Status") = CType(ccModulContent.DataContext, BaseItemViewModel).Status
                xdr.Item("StatusText") = CType(ccModulContent.DataContext, BaseItemViewModel).StatusText
                xdr.Item("StatusColor") = CType(ccModulContent.DataContext, BaseItemViewModel).StatusColor
            End If
        End If
    End Sub
End Class
