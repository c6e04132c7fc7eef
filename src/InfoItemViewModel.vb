' Bindable description of one module: name, icon, an embedded WPF element, an info text and a
' status triple, each setter raising PropertyChanged. Unlike the item view models, status here is
' set directly rather than derived from a row. The helpers turn GDI images into WPF images:
' ToBitmapImage(Icon) makes a Bitmap and passes it to the Bitmap overload, which encodes it as PNG
' into memory and decodes that into a BitmapImage.
Imports System.Drawing.Imaging
Imports System.Windows
Imports System.Windows.Media.Imaging

Public Class InfoItemViewModel
    Inherits BaseViewModel

    Private m_ModuleName As String
    Private m_ModuleIcon As BitmapImage
    Private m_InfoModule As FrameworkElement

    Private m_ModuleInfo As String

    Private m_Status As Integer
    Private m_StatusText As String
    Private m_StatusColor As String

    Property ModuleName As String
        Get
            Return m_ModuleName
        End Get
        Set(value As String)
            m_ModuleName = value
            OnPropertyChanged("ModuleName")
        End Set
    End Property

    Property ModuleIcon As BitmapImage
        Get
            Return m_ModuleIcon
        End Get
        Set(value As BitmapImage)
            m_ModuleIcon = value
            OnPropertyChanged("ModuleIcon")
        End Set
    End Property

    Property InfoModule As FrameworkElement
        Get
            Return m_InfoModule
        End Get
        Set(value As FrameworkElement)
            m_InfoModule = value
            OnPropertyChanged("InfoModule")
        End Set
    End Property

    Property ModuleInfo As String
        Get
            Return m_ModuleInfo
        End Get
        Set(value As String)
            m_ModuleInfo = value
            OnPropertyChanged("ModuleInfo")
        End Set
    End Property

    Property Status As Integer
        Get
            Return m_Status
        End Get
        Set(value As Integer)
            m_Status = value
            OnPropertyChanged("Status")
        End Set
    End Property

    Property StatusText As String
        Get
            Return m_StatusText
        End Get
        Set(value As String)
            m_StatusText = value
            OnPropertyChanged("StatusText")
        End Set
    End Property

    Property StatusColor As String
        Get
            Return m_StatusColor
        End Get
        Set(value As String)
            m_StatusColor = value
            OnPropertyChanged("StatusColor")
        End Set
    End Property


    Public Sub New()

    End Sub

    Public Sub New(moduleNameValue As String, moduleIconValue As BitmapImage)
        ModuleName = moduleNameValue
        ModuleIcon = moduleIconValue
    End Sub

    Public Sub New(moduleNameValue As String, moduleIconValue As BitmapImage, infoModuleValue As System.Windows.Controls.UserControl)
        ' Chains to the two-argument constructor so name and icon are set first; the UserControl
        ' is stored as a plain FrameworkElement.
        Me.New(moduleNameValue, moduleIconValue)
        InfoModule = infoModuleValue
    End Sub

    Public Function ConvertToImageSource(icon As Drawing.Icon) As System.Windows.Media.ImageSource
        ' Reads straight from the icon's native handle; Int32Rect.Empty takes the whole image and
        ' the empty size options keep its original size.
        Return System.Windows.Interop.Imaging.CreateBitmapSourceFromHIcon(
            icon.Handle,
            System.Windows.Int32Rect.Empty,
            System.Windows.Media.Imaging.BitmapSizeOptions.FromEmptyOptions())
    End Function
    Public Shared Function ToBitmapImage(ico As Drawing.Icon) As BitmapImage
        ' The temporary Bitmap is disposed on return, which works because the overload below has
        ' fully decoded it by then.
        Using bitmap As Drawing.Bitmap = ico.ToBitmap()
            Return ToBitmapImage(bitmap)
        End Using
    End Function
    Public Shared Function ToBitmapImage(bitmap As Drawing.Bitmap) As BitmapImage
        If bitmap IsNot Nothing Then
            Try
                Using memory As New IO.MemoryStream
                    bitmap.Save(memory, ImageFormat.Png)
                    ' Save leaves the stream at its end, so without rewinding the decoder would
                    ' find no data.
                    memory.Position = 0
                    Dim image As New BitmapImage
                    image.BeginInit()
                    image.StreamSource = memory
                    ' OnLoad makes EndInit read the whole stream now, so the image stays usable
                    ' after the Using block disposes the memory stream.
                    image.CacheOption = BitmapCacheOption.OnLoad
                    image.EndInit()
                    Return image
                End Using
            Catch ex As Exception

            End Try
        End If
        ' Reached for a Nothing bitmap and for any encoding or decoding failure swallowed above.
        Return Nothing
    End Function

End Class
