' Stores a WPF window's restore bounds under a per-window registry subkey of the current user,
' then reads them back to reposition the window and, for manually sized windows, resize it.
Imports Microsoft.Win32
Imports System.Globalization
Imports System.Windows
Public Class WindowPositionHelper
    Public RegPath As String = "SOFTWARE\Beltevex\"
    Public Sub SaveSize(ByVal win As Window)
        Dim key As RegistryKey = Registry.CurrentUser.CreateSubKey(RegPath & win.Name)
        ' RestoreBounds holds the normal-state rectangle, so a window saved while maximized or
        ' minimized still gets its normal size restored.
        key.SetValue("Bounds", win.RestoreBounds.ToString(CultureInfo.InvariantCulture))
        key.Close()
    End Sub
    Public Sub SetSize(ByVal win As Window)
        Dim key As RegistryKey = Registry.CurrentUser.OpenSubKey(RegPath & win.Name)
        If (key IsNot Nothing) Then
            Dim bounds As Object = key.GetValue("Bounds")
            key.Close()
            Dim rect As Rect = Rect.Parse(bounds.ToString())
            win.Top = rect.Top
            win.Left = rect.Left
            ' Windows sized to content keep their computed size and only take the stored position.
            If win.SizeToContent = Windows.SizeToContent.Manual Then
                win.Width = rect.Width
                win.Height = rect.Height
            End If
        End If
    End Sub
End Class
