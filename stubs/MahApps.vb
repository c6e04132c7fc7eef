' Plain stand-in for MahApps.Metro's MetroContentControl, which no package registry here serves:
' a plain ContentControl under MahApps' XAML namespace.
Imports System.Windows.Controls
Imports System.Windows.Markup

<Assembly: XmlnsDefinition("http://metro.mahapps.com/winfx/xaml/controls", "MahApps.Metro.Controls")>

Namespace MahApps.Metro.Controls

    Public Class MetroContentControl
        Inherits ContentControl
    End Class

End Namespace
