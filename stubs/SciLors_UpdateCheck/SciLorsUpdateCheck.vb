''' <summary>
''' Stand-in for the update-check library and the server it asks, which cannot be had here. The
''' server's list of newest versions is a file, one "name version" line each (for example
''' "bubblecrusher v0.2"), whose path the environment variable UPDATE_CHECK_LIST names.
''' </summary>
Public Class SciLorsUpdateCheck
    Public Function checkVersion(ByVal name As String, ByVal longname As String, ByVal version As String) As String
        Dim listFile As String = Environment.GetEnvironmentVariable("UPDATE_CHECK_LIST")
        If String.IsNullOrEmpty(listFile) Then
            Return "The update check failed: UPDATE_CHECK_LIST is not set."
        End If
        Try
            For Each line In System.IO.File.ReadAllLines(listFile)
                Dim fields() As String = line.Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
                If fields.Length = 2 AndAlso fields(0) = name Then
                    If AsVersion(fields(1)) > AsVersion(version) Then
                        Return longname & " " & fields(1) & " is available. You have " & version & "."
                    End If
                    Return longname & " " & version & " is up to date."
                End If
            Next
        Catch ex As Exception
            Return "The update check failed: " & ex.Message
        End Try
        Return "The update check failed: " & name & " is not in " & listFile & "."
    End Function

    ''' <summary>
    ''' Compares as versions, so v0.10 is newer than v0.9.
    ''' </summary>
    Private Function AsVersion(ByVal text As String) As Version
        Return New Version(text.TrimStart("v"c, "V"c))
    End Function
End Class
