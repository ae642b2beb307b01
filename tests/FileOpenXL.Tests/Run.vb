Imports System.Reflection
Imports FileOpenXL

' One program window at a time: WinForms under Mono runs the tests one after another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Starts FileOpenXL's main form the way the program does (the MainScreen default instance) and
' calls its event handlers by name, as the controls would.
Public Module Run
    Public Function Start() As MainScreen
        ' A new process would find the default folder again: drop the one kept from the last start.
        INIRegistryLib.GetDefaultDirectory(True)
        Dim Screen = Global.FileOpenXL.My.MyProject.Forms.MainScreen
        Screen.Show()
        Application.DoEvents()
        Return Screen
    End Function

    Public Sub CloseAll()
        For Each Open As Form In Application.OpenForms.Cast(Of Form).ToList()
            Open.Close()
        Next
        Global.FileOpenXL.My.MyProject.Forms.MainScreen = Nothing
    End Sub

    Public Function Handler(Screen As Form, Name As String, Optional e As EventArgs = Nothing) As Object
        Dim m = Screen.GetType.GetMethod(Name, BindingFlags.NonPublic Or BindingFlags.Instance)
        Dim r = m.Invoke(Screen, {Screen, If(e, EventArgs.Empty)})
        Application.DoEvents()
        Return r
    End Function

    Public Sub OpenFolder(Screen As MainScreen, Folder As String)
        Screen.tscbDirectories.Text = Folder
        Handler(Screen, "tscbDirectories_KeyUp", New KeyEventArgs(Keys.Enter))
    End Sub

    Public Function Column(Screen As MainScreen, Name As String) As List(Of String)
        Return Screen.dgvMsgData.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells(Name).Value.ToString).ToList
    End Function
End Module
