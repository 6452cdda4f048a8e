Public Class DebugTmp
    <Fact>
    Public Sub Dbg()
        OnUI(Sub()
                 Dim f As AutoHDR.Form1 = MainForm()
                 f.Show()
                 Dim sFile As String = Path.Combine(TempDir(), "test.dng")
                 File.WriteAllBytes(sFile, TiffTests.MakeDng())
                 File.Copy(sFile, "/tmp/tt/test.dng", True)
                 Dim aFile As New AutoHDR.Form1.HDRFile(sFile)
                 f.FullImageData = New AutoHDR.ImageData()
                 f.GetType().GetField("bIsDNG", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(f, True)
                 f.LoadTiffInformation(aFile)
                 Dim s As String = f.FullImageData.W & "x" & f.FullImageData.H & " " & aFile.ISO & " " & aFile.f & " " & aFile.shutter & " " & aFile.EC & " " & Field(f, "nOriginalWidth") & " " & Field(f, "nCompression") & " " & Field(f, "nTiles") & " " & Field(f, "nNewSubFileType") & " " & Field(f, "IFDs").Count & vbLf
                 For y = 0 To f.FullImageData.H - 1
                     For x = 0 To f.FullImageData.W - 1
                         With f.FullImageData.pixRGB(y * f.FullImageData.W + x)
                             s &= (.R \ 256) & "/" & (.G \ 256) & "/" & (.B \ 256) & " "
                         End With
                     Next
                     s &= vbLf
                 Next
                 Throw New Exception(s)
             End Sub)
    End Sub
End Class
