Imports System.Data.OleDb

Namespace Initialisation

    Public Class Initialisation

        ''' <summary>
        ''' Prepares what frmMain_Load reads: the app settings, the user's data folder, the schema
        ''' from its shipped definition, and on the first start the search tree from the shipped
        ''' search-tree definition. False, once the user has been told why, when these cannot be
        ''' prepared (a settings file that cannot be read, say).
        ''' </summary>
        Public Shared Function Startup() As Boolean

            Try
                PATH_USERDATA.Create()
                APP_SETTINGS.Load(CONFIG_APPSETTINGS.FullName)

                SaveToSerialization(PATH_SCHEMA.FullName, SchemaFromFile(PATH_SCHEMA_DEFINITION.FullName))

                If Not IO.File.Exists(PATH_SEARCHTREE.FullName) Then
                    Using tree As New TreeView
                        My.Forms.frmMain.SearchTreeDataFromFile(PATH_SEARCHTREE_DEFINITION.FullName).ToTree(tree)
                        SaveToSerialization(PATH_SEARCHTREE.FullName, New TreeViewData(tree))
                    End Using
                End If

                Return True
            Catch ex As Exception
                MessageBox(Nothing, "Initialisation.Startup", "Error Occurred", frmMessage.enumMessage.typError, "The program could not prepare its files and will close: " & ex.Message, "OK", "", "", "", False)
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Reads the FIELD, RELATION and RANGE lines of the schema definition; other lines are
        ''' comments.
        ''' </summary>
        Private Shared Function SchemaFromFile(ByVal strPath As String) As SQL.Schema

            Dim result As New SQL.Schema

            For Each strLine As String In IO.File.ReadAllLines(strPath)
                Dim strRow() As String = Split(strLine, ",")
                Select Case strRow(0)
                    Case "FIELD"
                        Dim objTable As Database.AccessDatabase.Table = result.Tables.Find(Function(obj) obj.Name = strRow(1))
                        If objTable Is Nothing Then
                            objTable = New Database.AccessDatabase.Table(strRow(1))
                            result.Tables.Add(objTable)
                        End If
                        objTable.Fields.Add(New Database.AccessDatabase.Field(strRow(2), CType(CInt(strRow(3)), OleDbType), CLng(strRow(4))))
                    Case "RELATION"
                        result.Relations.Add(New SQL.Schema.Relation With {.TableA = strRow(1), .FieldA = strRow(2), .TableB = strRow(3), .FieldB = strRow(4)})
                    Case "RANGE"
                        result.Ranges.Add(New SQL.Schema.Range With {.Table = strRow(1), .FieldMin = strRow(2), .FieldMax = strRow(3)})
                End Select
            Next

            Return result

        End Function

    End Class

End Namespace
