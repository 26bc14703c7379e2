Module TestHelpers
    ''' <summary>
    ''' A new program folder holding the shipped PSettings.ini, with the given Section, Key, Value triples set in it.
    ''' </summary>
    Public Function NewAppFolder(ByVal ParamArray Changes() As String) As String
        Dim Folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(Folder)
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PSettings.ini"), Path.Combine(Folder, "PSettings.ini"))
        For i As Integer = 0 To Changes.Length - 1 Step 3
            Call New INIAccess().INIWrite(Path.Combine(Folder, "PSettings.ini"), Changes(i), Changes(i + 1), Changes(i + 2))
        Next
        Return Folder
    End Function

    ''' <summary>
    ''' Runs Action on this thread and hands each dialog that it opens to Answer, which must close it.
    ''' </summary>
    Public Sub AnswerDialogs(ByVal Answer As Action(Of Form), ByVal Action As Action)
        Dim Answered As New List(Of Form)
        Using Tick As New Timer With {.Interval = 200}
            AddHandler Tick.Tick, Sub()
                                      For Each Dialog As Form In Application.OpenForms.Cast(Of Form).ToList
                                          If Dialog.Visible AndAlso Not Answered.Contains(Dialog) Then
                                              Answered.Add(Dialog)
                                              Answer(Dialog)
                                          End If
                                      Next
                                  End Sub
            Tick.Start()
            Action()
        End Using
    End Sub

    ''' <summary>
    ''' The text of a message box as Mono's Windows Forms holds it; empty for another form.
    ''' </summary>
    Public Function MessageText(ByVal Dialog As Form) As String
        Return CStr(Dialog.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)?.GetValue(Dialog))
    End Function
End Module
