<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs each test body on its own STA thread. My.Forms is per thread, so the body gets a fresh
''' Form1 (and AdvancedOptions, PreviewWindow) as the program itself creates them.
''' </summary>
Module TestHost
    Sub OnUI(ByVal body As Action, Optional ByVal bKeepSettings As Boolean = False)
        Dim failure As Exception = Nothing
        If Not bKeepSettings AndAlso GetAllSettings("AutoHDR", "User") IsNot Nothing Then DeleteSetting("AutoHDR") ' a test starts from the defaults
        Dim t As New Thread(Sub()
                                Try
                                    body()
                                Catch ex As Exception
                                    failure = ex
                                End Try
                                For Each aForm As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                                    aForm.Dispose() ' no form outlives its test: Application.Exit would close it with prompts
                                Next
                            End Sub)
        t.SetApartmentState(ApartmentState.STA)
        t.Start()
        t.Join()
        If failure IsNot Nothing Then Throw New Exception(failure.ToString())
    End Sub

    Function MainForm() As AutoHDR.Form1
        Return AutoHDR.My.MyProject.Forms.Form1
    End Function

    ''' <summary>Raises a control's event (sEvent: "MouseDown", ...) as a user's action does.</summary>
    Sub Raise(ByVal c As Control, ByVal sEvent As String, ByVal e As EventArgs)
        GetType(Control).GetMethod("On" & sEvent, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {e.GetType()}, Nothing).Invoke(c, {e})
    End Sub

    ''' <summary>Calls a private member of o (a method) by name.</summary>
    Function CallPrivate(ByVal o As Object, ByVal sName As String, ParamArray args() As Object) As Object
        Return o.GetType().GetMethod(sName, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).Invoke(o, args)
    End Function

    ''' <summary>Reads a private field of o by name.</summary>
    Function Field(ByVal o As Object, ByVal sName As String) As Object
        Return o.GetType().GetField(sName, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.Static).GetValue(o)
    End Function

    ''' <summary>
    ''' Hands each shown form of type sTypeName that comes up from now on to answer, until answer
    ''' returns True.
    ''' </summary>
    Sub WhenFormOpens(ByVal sTypeName As String, ByVal answer As Func(Of Form, Boolean))
        Dim aTimer As New Windows.Forms.Timer With {.Interval = 50}
        AddHandler aTimer.Tick, Sub()
                                    For Each aForm As Form In Application.OpenForms
                                        If aForm.GetType().Name = sTypeName AndAlso aForm.Visible Then ' a dialog's hidden form outlives it
                                            If answer(aForm) Then aTimer.Stop()
                                            Exit For
                                        End If
                                    Next
                                End Sub
        aTimer.Start()
    End Sub

    ''' <summary>
    ''' Answers the message boxes that come up from now on with aReplies, in turn, and collects their
    ''' captions.
    ''' </summary>
    Function AnswerMessages(ByVal ParamArray aReplies() As DialogResult) As List(Of String)
        Dim aCaptions As New List(Of String)
        WhenFormOpens("MessageBoxForm", Function(aForm)
                                            aCaptions.Add(aForm.Text)
                                            aForm.DialogResult = aReplies(aCaptions.Count - 1)
                                            Return aCaptions.Count = aReplies.Length
                                        End Function)
        Return aCaptions
    End Function

    ''' <summary>
    ''' Types sFile into the next file dialog that comes up and presses its Open or Save button;
    ''' with Nothing, presses Cancel in the next file or font dialog.
    ''' </summary>
    Sub AnswerFileDialog(ByVal sFile As String)
        Dim nTicks As Integer = 0
        WhenFormOpens("DialogForm", Function(aForm)
                                        ' Half a second to list its folder first: Mono's dialog pressed while it lists waits forever.
                                        nTicks += 1
                                        If nTicks < 10 Then Return False
                                        Dim aControls = aForm.Controls.Cast(Of Control)()
                                        If sFile IsNot Nothing Then aControls.OfType(Of ComboBox)().First(Function(c) c.DropDownStyle <> ComboBoxStyle.DropDownList).Text = sFile
                                        aControls.OfType(Of Button)().First(Function(c) If(sFile Is Nothing, c.Text = "Cancel", c.Text = "Open" Or c.Text = "Save")).PerformClick()
                                        Return True
                                    End Function)
    End Sub

    ''' <summary>A folder of its own for a test's files.</summary>
    Function TempDir() As String
        Dim sDir As String = Path.Combine(Path.GetTempPath(), "autohdr-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(sDir)
        Return sDir
    End Function
End Module
