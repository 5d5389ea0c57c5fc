'フォームと共有変数を使うので、テストは並列に走らせない
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Test helpers: a scratch folder for DirOpen and the samples, and a timer that answers the
''' program's MsgBox calls (they are modal) and keeps their texts.
''' </summary>
Friend Module TestUtil
    Friend Messages As New List(Of String)
    Friend Answer As DialogResult = DialogResult.OK

    Friend Function Samples() As String
        Return Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "samples"))
    End Function

    Friend Function NewDir() As String
        Dim d As String = Path.Combine(Path.GetTempPath(), "b3t" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(d)
        For Each f As String In Directory.GetFiles(Samples())
            File.Copy(f, Path.Combine(d, Path.GetFileName(f)))
        Next
        DirOpen = d : Mprop = 14 : Cr = vbCrLf : KdataChange = 0
        Messages.Clear()
        Return d
    End Function

    ' Runs act while a timer closes every message box it finds, with Answer
    Friend Sub WithMsgBox(ByVal act As Action)
        Dim t As New Timer With {.Interval = 50}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                   If f.GetType().Name.Contains("MessageBox") Then
                                       Messages.Add(f.Text & ":" & CStr(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f)))
                                       f.DialogResult = Answer
                                       f.Close()
                                   End If
                               Next
                           End Sub
        t.Start()
        Try
            act()
        Finally
            t.Stop()
        End Try
    End Sub
End Module
