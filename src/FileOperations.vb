Imports System.IO

''' <summary>
''' The files the program writes for the user: exports and summaries.
''' </summary>
Public Module FileOperations

    ''' <summary>
    ''' A new file in the user's output folder that no earlier export or summary has taken, e.g.
    ''' "Summary 3.html" when "Summary 1.html" and "Summary 2.html" exist.
    ''' </summary>
    Public Function ConstructOutputFileName(ByVal strName As String, ByVal strExtension As String) As FileInfo

        Dim objFolder As DirectoryInfo = Directory.CreateDirectory(Path.Combine(PATH_USERDATA.FullName, "Output"))
        Dim intNumber As Integer = 1

        Do While File.Exists(Path.Combine(objFolder.FullName, strName & " " & intNumber & "." & strExtension))
            intNumber += 1
        Loop

        Return New FileInfo(Path.Combine(objFolder.FullName, strName & " " & intNumber & "." & strExtension))

    End Function

End Module
