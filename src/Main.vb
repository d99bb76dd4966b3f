Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary

''' <summary>
''' The paths, the app settings and the helpers the whole program shares. The databases and the
''' shipped definitions sit in the Data folder beside the program; what the program writes sits in
''' the user's data folder.
''' </summary>
Public Module Main

    Private ReadOnly PATH_DATA As String = Path.Combine(Path.GetDirectoryName(GetType(Main).Assembly.Location), "Data")

    Public ReadOnly PATH_USERDATA As New DirectoryInfo(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "ZendaDor", "Article 5 Browser"))

    Public ReadOnly PATH_DATABASE_12 As New FileInfo(Path.Combine(PATH_DATA, "WRC12.mdb"))
    Public ReadOnly PATH_DATABASE_15 As New FileInfo(Path.Combine(PATH_DATA, "WRC15.mdb"))
    Public ReadOnly PATH_DATABASE_19 As New FileInfo(Path.Combine(PATH_DATA, "WRC19.mdb"))
    Public ReadOnly PATH_DATABASE_23 As New FileInfo(Path.Combine(PATH_DATA, "WRC23.mdb"))

    ''' <summary>
    ''' The shipped definitions that Startup turns into PATH_SCHEMA and PATH_SEARCHTREE.
    ''' </summary>
    Public ReadOnly PATH_SCHEMA_DEFINITION As New FileInfo(Path.Combine(PATH_DATA, "Schema.txt"))
    Public ReadOnly PATH_SEARCHTREE_DEFINITION As New FileInfo(Path.Combine(PATH_DATA, "SearchTree.txt"))

    Public ReadOnly PATH_SCHEMA As New FileInfo(Path.Combine(PATH_USERDATA.FullName, "schema.bin"))
    Public ReadOnly PATH_SEARCHTREE As New FileInfo(Path.Combine(PATH_USERDATA.FullName, "searchtree.bin"))
    Public ReadOnly PATH_OUTPUTTREE As New FileInfo(Path.Combine(PATH_USERDATA.FullName, "outputtree.bin"))
    Public ReadOnly CONFIG_APPSETTINGS As New FileInfo(Path.Combine(PATH_USERDATA.FullName, "settings.bin"))

    Public APP_SETTINGS As New Settings

    ''' <summary>
    ''' Nothing when the file does not exist.
    ''' </summary>
    Public Function LoadFromSerialization(ByVal strPath As String) As Object

        If Not File.Exists(strPath) Then Return Nothing

        Using fs As New FileStream(strPath, FileMode.Open)
            Return New BinaryFormatter().Deserialize(fs)
        End Using

    End Function

    Public Sub SaveToSerialization(ByVal strPath As String, ByVal obj As Object)

        Using fs As New FileStream(strPath, FileMode.Create)
            Dim bf As New BinaryFormatter
            bf.Serialize(fs, obj)
        End Using

    End Sub

    ''' <summary>
    ''' Example: 83.5 seconds gives "1 min 23.50 sec".
    ''' </summary>
    Public Function TimeSpanToString(ByVal ts As TimeSpan) As String

        If ts.TotalMinutes >= 1 Then
            Return Math.Floor(ts.TotalMinutes).ToString & " min " & (ts.TotalSeconds Mod 60).ToString("0.00") & " sec"
        Else
            Return ts.TotalSeconds.ToString("0.00") & " sec"
        End If

    End Function

    ''' <summary>
    ''' Shows frmMessage and returns the button that closed it. strID names the place the message
    ''' comes from.
    ''' </summary>
    Public Function MessageBox(ByVal owner As Form, ByVal strID As String, ByVal strTitle As String, ByVal typ As frmMessage.enumMessage, ByVal strMessage As String,
                               ByVal strButton1 As String, ByVal strButton2 As String, ByVal strButton3 As String,
                               ByVal strCheckText As String, ByVal blnChecked As Boolean) As frmMessage.enumButton

        Using frm As New frmMessage
            Return frm.ShowDialog(owner, strTitle, typ, strMessage, strButton1, strButton2, strButton3, strCheckText, blnChecked)
        End Using

    End Function

    ''' <summary>
    ''' Opens a file or an address with the shell's default handler. Mono's shell start finds no
    ''' handler for documents and addresses, so there the desktop's own opener, xdg-open, is asked.
    ''' </summary>
    Public Sub OpenLink(ByVal strPath As String)
        Try
            System.Diagnostics.Process.Start(strPath)
        Catch ex As System.ComponentModel.Win32Exception
            System.Diagnostics.Process.Start("xdg-open", """" & strPath & """")
        End Try
    End Sub

    ''' <summary>
    ''' Opens a support mail in the default mail program.
    ''' </summary>
    Public Sub ContactSupport(ByVal strSubject As String, ByVal strBody As String)
        OpenLink("mailto:support@zendador.example?subject=" & Uri.EscapeDataString(strSubject) & "&body=" & Uri.EscapeDataString(strBody))
    End Sub

End Module
