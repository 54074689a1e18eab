''' <summary>
''' Reads an INI file in managed code each time a value is asked for, so an edited file counts
''' without a restart. Section and key names match without regard to case; names and values are
''' trimmed.
''' </summary>
Public Class INIFiles

    Private strFilename As String

    Public Sub New(ByVal Filename As String)
        strFilename = Filename
    End Sub

    Public Function GetString(ByVal Section As String, ByVal Key As String, ByVal [Default] As String) As String
        If Not System.IO.File.Exists(strFilename) Then
            Return [Default]
        End If

        Dim CurrentSection As String = ""
        For Each Line As String In System.IO.File.ReadAllLines(strFilename)
            Line = Line.Trim()
            If Line.StartsWith("[") And Line.EndsWith("]") Then
                CurrentSection = Line.Substring(1, Line.Length - 2).Trim()
            ElseIf Line.Contains("=") And String.Compare(CurrentSection, Section, True) = 0 Then
                Dim Pos As Integer = Line.IndexOf("=")
                If String.Compare(Line.Substring(0, Pos).Trim(), Key, True) = 0 Then
                    Return Line.Substring(Pos + 1).Trim()
                End If
            End If
        Next
        Return [Default]
    End Function

End Class
