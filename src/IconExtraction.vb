Imports System.IO

Namespace IconExtraction

    Public Enum IconSize
        SmallIcon
        LargeIcon
    End Enum

    Public Class Routines

        ''' <summary>
        ''' The icon the system shows for files of the extension, e.g. ".txt", at 16 or 32 pixels.
        ''' It is taken from a sample file made in strFolder (the temp folder when empty), since
        ''' Icon.ExtractAssociatedIcon needs a file. blnLinkOverlay asks for the shortcut arrow,
        ''' which the managed icon cannot add.
        ''' </summary>
        Public Shared Function GetDefaultIcon(ByVal strExtension As String, ByVal size As IconSize, ByVal blnLinkOverlay As Boolean, ByVal strFolder As String) As Icon

            If strFolder = "" Then strFolder = Path.GetTempPath
            Dim strSample As String = Path.Combine(strFolder, "icon" & strExtension)
            If Not File.Exists(strSample) Then File.WriteAllText(strSample, "")

            Using objIcon As Icon = Icon.ExtractAssociatedIcon(strSample)
                Dim intSize As Integer = If(size = IconSize.SmallIcon, 16, 32)
                Return New Icon(objIcon, intSize, intSize)
            End Using

        End Function

    End Class

End Namespace
