' Tests that make forms must not run in parallel: Mono's font code crashes otherwise.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Steps the tests share: the dialog's registry key, its boxes, and the message boxes it shows.
Public Module Dialog

    Public Const KEY_PATH As String = "HKEY_CURRENT_USER\Software\AlriFen"
    Public Const VALID_LOCK As String = "ABCD-EFGH-IJ1K-LMNO-PQRS"

    ' Clears the saved values, then saves the given name and value pairs.
    Public Sub ClearRegistry(ParamArray pairs() As String)
        Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("Software\AlriFen", False)
        For i As Integer = 0 To pairs.Length - 2 Step 2
            Microsoft.Win32.Registry.SetValue(KEY_PATH, pairs(i), pairs(i + 1))
        Next
    End Sub

    Public Function Saved(name As String) As String
        Return CStr(Microsoft.Win32.Registry.GetValue(KEY_PATH, name, Nothing))
    End Function

    ' Runs the step, closing each message box it shows; returns their captions and texts.
    Public Function Boxes(doStep As Action) As List(Of String)
        Dim shown As New List(Of String)
        Dim closer As New Timer With {.Interval = 100}
        AddHandler closer.Tick,
            Sub()
                For Each box As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) Not TypeOf f Is m_serial).ToList()
                    Dim text As FieldInfo = box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                    shown.Add(box.Text & ": " & CStr(text?.GetValue(box)))
                    box.Close()
                Next
            End Sub
        closer.Start()
        Try
            doStep()
        Finally
            closer.Dispose()
        End Try
        Return shown
    End Function

    ' Leaves a box as the user does, by raising its LostFocus.
    Public Sub Leave(dialog As m_serial, name As String)
        GetType(Control).GetMethod("OnLostFocus", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(dialog.Controls(name), {EventArgs.Empty})
    End Sub

    ' A folder holding a readme.txt whose third line gives the build date, saved as the install folder.
    Public Function InstallFolderWithReadme(buildDate As String) As String
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "alrifen-install")
        IO.Directory.CreateDirectory(folder)
        IO.File.WriteAllLines(IO.Path.Combine(folder, "readme.txt"), {"AlriFen", "", "Build Date:  " & buildDate})
        Microsoft.Win32.Registry.SetValue(KEY_PATH, "InstallFolder", folder)
        Return folder
    End Function

End Module
