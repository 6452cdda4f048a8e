<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs each test body on its own STA thread. My.Forms is per thread, so the body gets a fresh
''' Form1 (and AdvancedOptions, PreviewWindow) as the program itself creates them.
''' </summary>
Module TestHost
    Sub OnUI(ByVal body As Action)
        Dim failure As Exception = Nothing
        If GetAllSettings("AutoHDR", "User") IsNot Nothing Then DeleteSetting("AutoHDR") ' each test starts from the defaults
        Dim t As New Thread(Sub()
                                Try
                                    body()
                                Catch ex As Exception
                                    failure = ex
                                End Try
                            End Sub)
        t.SetApartmentState(ApartmentState.STA)
        t.Start()
        t.Join()
        If failure IsNot Nothing Then Throw New Exception(failure.ToString())
    End Sub

    Function MainForm() As AutoHDR.Form1
        Return AutoHDR.My.MyProject.Forms.Form1
    End Function

    ''' <summary>Calls a private member of o (a method) by name.</summary>
    Function CallPrivate(ByVal o As Object, ByVal sName As String, ParamArray args() As Object) As Object
        Return o.GetType().GetMethod(sName, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).Invoke(o, args)
    End Function

    ''' <summary>Reads a private field of o by name.</summary>
    Function Field(ByVal o As Object, ByVal sName As String) As Object
        Return o.GetType().GetField(sName, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.Static).GetValue(o)
    End Function

    ''' <summary>A folder of its own for a test's files.</summary>
    Function TempDir() As String
        Dim sDir As String = Path.Combine(Path.GetTempPath(), "autohdr-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(sDir)
        Return sDir
    End Function
End Module
