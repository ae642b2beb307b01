' Stand-in for the Windows API Code Pack (Microsoft.WindowsAPICodePack.Dialogs and .Shell): the
' common open dialog hands on to WinForms' own FolderBrowserDialog / OpenFileDialog. The Shell
' namespaces hold only the names the code imports.
Namespace Microsoft.WindowsAPICodePack.Dialogs

    Public Enum CommonFileDialogResult
        None = 0
        Ok = 1
        Cancel = 2
    End Enum

    Public Class CommonOpenFileDialog
        Implements IDisposable

        Public Property IsFolderPicker As Boolean
        Public Property EnsureFileExists As Boolean
        Public Property EnsurePathExists As Boolean
        ''' <summary>
        ''' This property is kept but never read here. In the Code Pack it lets the dialog return
        ''' shell items that are not file system paths, such as libraries.
        ''' </summary>
        Public Property AllowNonFileSystemItems As Boolean
        Public Property Multiselect As Boolean
        Public Property Title As String = ""
        Public Property InitialDirectory As String = ""
        Public Property FileName As String = ""

        Private Class Owner
            Implements IWin32Window
            Public Property Handle As IntPtr Implements IWin32Window.Handle
        End Class

        Public Function ShowDialog(Optional ownerWindowHandle As IntPtr = Nothing) As CommonFileDialogResult
            Dim w As IWin32Window = If(ownerWindowHandle = IntPtr.Zero, Nothing, New Owner With {.Handle = ownerWindowHandle})
            If IsFolderPicker Then
                Using dlg As New FolderBrowserDialog With {.Description = Title, .SelectedPath = InitialDirectory, .ShowNewFolderButton = True}
                    If dlg.ShowDialog(w) <> DialogResult.OK Then Return CommonFileDialogResult.Cancel
                    If EnsurePathExists AndAlso Not IO.Directory.Exists(dlg.SelectedPath) Then Return CommonFileDialogResult.Cancel
                    FileName = dlg.SelectedPath
                End Using
            Else
                Using dlg As New OpenFileDialog With {.Title = Title, .InitialDirectory = InitialDirectory, .Multiselect = Multiselect,
                                                      .CheckFileExists = EnsureFileExists, .CheckPathExists = EnsurePathExists}
                    If dlg.ShowDialog(w) <> DialogResult.OK Then Return CommonFileDialogResult.Cancel
                    ' Only the first chosen file reaches FileName here, even with Multiselect on.
                    ' The Code Pack dialog gives every chosen file through FileNames.
                    FileName = dlg.FileName
                End Using
            End If
            Return CommonFileDialogResult.Ok
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class
End Namespace

Namespace Microsoft.WindowsAPICodePack.Shell
    Public Class ShellObject
    End Class
End Namespace

Namespace Microsoft.WindowsAPICodePack.Shell.PropertySystem
    Public Class SystemProperties
    End Class
End Namespace
