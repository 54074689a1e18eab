''' <summary>
''' Checks GetString against a temporary INI file whose target section and key are padded,
''' lower-case, and come after the same key in another section.
''' </summary>
Public Class INIFilesTests

    <Fact>
    Public Sub GetStringReadsTheKeyOfItsSectionOnly()
        Dim Path As String = IO.Path.GetTempFileName()
        File.WriteAllText(Path, "[OTHER]" & vbLf & "SERVER1=http://other" & vbLf & " [ qoe ] " & vbLf & "  server1 =  http://127.0.0.1:1  " & vbLf)
        Dim Ini As New INIFiles(Path)

        Assert.Equal("http://127.0.0.1:1", Ini.GetString("QOE", "SERVER1", "def"))
        Assert.Equal("def", Ini.GetString("QOE", "WORKINGID", "def"))
        Assert.Equal("def", Ini.GetString("NONE", "SERVER1", "def"))
        ' A path that does not exist yields the default without reading anything.
        Assert.Equal("def", New INIFiles(Path & ".missing").GetString("QOE", "SERVER1", "def"))
        File.Delete(Path)
    End Sub

End Class
