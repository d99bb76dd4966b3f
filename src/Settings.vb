''' <summary>
''' Keeps a string-keyed dictionary of setting values and writes it to or reads it from a file with
''' BinaryFormatter, while Load accepts only the types that SettingsBinder names. SaveFormSettings
''' and LoadFormSettings store a form's window state, location and size under a caller-chosen key
''' prefix. They then call ControlRec, which walks the child controls recursively and stores
''' splitter distances, ListView column widths and selected tab indexes under dotted keys built from
''' that prefix. Every value goes through SaveSetting and LoadSetting, so all of it lands in Data
''' and is written out by the next Save. SettingsChanged fires only when a caller passes
''' blnChangeEvent as True.
''' </summary>
Public Class Settings

    'Member variables

    Public Data As New Dictionary(Of String, Object)
    ''' <summary>
    ''' The event args carry a reference to Data itself, so handlers see the same dictionary and any
    ''' later changes made to it.
    ''' </summary>
    Public Event SettingsChanged As EventHandler(Of ItemEventArgs)

    'Constructors

    Public Sub New()
        ' A new instance starts with an empty dictionary until Load replaces it or SaveSetting
        ' adds entries.
        Data = New Dictionary(Of String, Object)
    End Sub

    'Public functions

    Public Sub SaveFormSettings(ByVal frm As Form, ByVal key As String, Optional ByVal blnChangeEvent As Boolean = False)
        ' Position and size are stored only for a Normal window, so when a form is closed
        ' maximized or minimized, the bounds it last had as a Normal window stay stored under the
        ' key.
        Select Case frm.WindowState
            Case FormWindowState.Normal
                SaveSetting(key & ".windowstate", frm.WindowState)
                SaveSetting(key & ".position", frm.Location)
                SaveSetting(key & ".size", frm.Size)
            Case FormWindowState.Maximized, FormWindowState.Minimized
                SaveSetting(key & ".windowstate", frm.WindowState)
        End Select

        ' Child-control values are stored before the event fires, so handlers see them in Data.
        ControlRec(key, frm, True)

        If blnChangeEvent Then OnSettingsChanged(New ItemEventArgs(Data))
    End Sub

    Public Sub LoadFormSettings(ByVal frm As Form, ByVal key As String)
        ' Each value is applied only if it was stored before, so on first use the form keeps its
        ' designer values.
        If Exists(key & ".windowstate") Then
            frm.WindowState = LoadSetting(Of FormWindowState)(key & ".windowstate", FormWindowState.Normal)
        End If

        Dim screenbounds As Rectangle = Screen.FromControl(frm).Bounds

        If Exists(key & ".position") Then
            Dim point = LoadSetting(Of Drawing.Point)(key & ".position", Nothing)
            ' Only the top-left corner is clamped, to the screen's origin. For example, with the
            ' screen at (0,0), a saved point of (-50,120) becomes (0,120), while a point past the
            ' right or bottom edge is kept as it is.
            If point.X < screenbounds.X Then point.X = screenbounds.X
            If point.Y < screenbounds.Y Then point.Y = screenbounds.Y
            frm.Location = point
        End If
        If Exists(key & ".size") Then
            Dim Size = LoadSetting(Of Drawing.Size)(key & ".size", Nothing)
            ' Size is capped at the screen's size but not checked against the position. For
            ' example, a saved 2500x900 on a 1920x1080 screen becomes 1920x900.
            If Size.Width > screenbounds.Width Then Size.Width = screenbounds.Width
            If Size.Height > screenbounds.Height Then Size.Height = screenbounds.Height
            frm.Size = Size
        End If

        ' Reads the child-control values with the same key prefix that SaveFormSettings wrote them
        ' under.
        ControlRec(key, frm, False)

    End Sub

    ''' <summary>
    ''' Nothing is accepted, and any other value's runtime type must be marked serializable, because
    ''' Save writes the whole dictionary with BinaryFormatter. An existing key is overwritten.
    ''' </summary>
    Public Sub SaveSetting(ByVal key As String, ByVal val As Object, Optional ByVal blnChangeEvent As Boolean = False)

        If val Is Nothing OrElse val.GetType.IsSerializable Then
            If Data.ContainsKey(key) Then
                Data.Item(key) = val
            Else
                Data.Add(key, val)
            End If
            If blnChangeEvent Then
                OnSettingsChanged(New ItemEventArgs(Data))
            End If
        Else
            ' A rejected value leaves Data unchanged and raises no event.
            Throw New Exception("Specified object is not serializable")
        End If
    End Sub

    ''' <summary>
    ''' Returns objDefault when the key is absent or when the cast to T throws, so a caller can't
    ''' tell a missing key from a stored value of the wrong type.
    ''' </summary>
    Public Function LoadSetting(Of T)(ByVal key As String, ByVal objDefault As T) As T
        Dim obj As Object
        If Exists(key) Then
            obj = Data.Item(key)
        Else
            Return objDefault
        End If

        Try
            Return CType(obj, T)
        Catch ex As Exception
            Return objDefault
        End Try
    End Function

    ''' <summary>
    ''' A missing file leaves Data as it is, and so does a file whose root object is not a
    ''' Dictionary(Of String, Object). A SerializationException, including one thrown by
    ''' SettingsBinder, is passed on with Data unchanged, and the stream is closed in every case.
    ''' </summary>
    Public Sub Load(ByVal strFileName As String)
        If IO.File.Exists(strFileName) Then
            Dim fs As New System.IO.FileStream(strFileName, IO.FileMode.Open)
            Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter With {.Binder = New SettingsBinder}

            Try
                Dim obj As Object = bf.Deserialize(fs)
                If TypeOf (obj) Is Dictionary(Of String, Object) Then
                    ' Data is replaced as a whole, so keys set before Load that are absent from
                    ' the file are dropped.
                    Data = DirectCast(obj, Dictionary(Of String, Object))
                End If
            Catch ex As System.Runtime.Serialization.SerializationException
                Throw
            Finally
                fs.Close()
            End Try
        End If
    End Sub

    Public Sub Save(ByVal strFileName As String)
        ' FileMode.Create truncates an existing file before the dictionary is written.
        Dim fs As New System.IO.FileStream(strFileName, IO.FileMode.Create)
        Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
        Try
            bf.Serialize(fs, Data)
        Catch ex As System.Runtime.Serialization.SerializationException
            Throw
        Finally
            fs.Close()
        End Try
    End Sub

    'Private functions

    Protected Overridable Sub OnSettingsChanged(ByVal e As ItemEventArgs)
        RaiseEvent SettingsChanged(Me, e)
    End Sub

    ''' <summary>
    ''' Depth-first walk over obj.Controls that either writes values to Data or reads them back,
    ''' depending on blnSave. Each control kind gets its own key suffix, and containers are
    ''' descended into with a longer prefix.
    ''' </summary>
    Private Sub ControlRec(ByVal frmName As String, ByVal obj As Control, ByVal blnSave As Boolean)
        For Each ctl As Control In obj.Controls
            Dim blnSkip As Boolean = False
            ' The recursion below sits inside the same branch, so a Tag of False excludes the
            ' control together with all of its children.
            If ctl.Tag IsNot Nothing AndAlso TypeOf (ctl.Tag) Is Boolean Then
                If CBool(ctl.Tag) = False Then blnSkip = True
            End If
            If Not blnSkip Then
                ' Matching is on the exact type name, so a class derived from SplitContainer,
                ' ListView or TabControl stores nothing of its own, although its children are
                ' still visited.
                Select Case ctl.GetType.Name
                    Case GetType(SplitContainer).Name
                        Dim key As String = String.Format("{0}.{1}.splitterdistance", frmName, ctl.Name)
                        If blnSave Then
                            SaveSetting(key, DirectCast(ctl, SplitContainer).SplitterDistance)
                        Else
                            Dim oSplit As SplitContainer = DirectCast(ctl, SplitContainer)

                            If Exists(key) Then
                                Dim intDistance = LoadSetting(Of Integer)(key, 0)
                                ' If the setter throws, for example because the stored distance
                                ' doesn't fit the control's current size, the exception is
                                ' swallowed and the splitter stays where it was.
                                Try
                                    If oSplit.IsSplitterFixed = False Then
                                        oSplit.SplitterDistance = intDistance
                                    End If
                                Catch ex As Exception

                                End Try

                            End If
                        End If
                    Case (GetType(ListView).Name)
                        ' BeginUpdate and EndUpdate hold off redrawing while every column width
                        ' changes.
                        DirectCast(ctl, ListView).BeginUpdate()
                        For Each col As ColumnHeader In DirectCast(ctl, ListView).Columns
                            ' Columns are keyed by header text, so columns with equal text share
                            ' one key, where the last one saved wins, and renaming a header loses
                            ' its stored width.
                            Dim key As String = String.Format("{0}.{1}.columns.{2}", frmName, ctl.Name, col.Text)
                            If blnSave Then
                                SaveSetting(key, col.Width)
                            Else
                                If Exists(key) Then
                                    col.Width = LoadSetting(Of Integer)(key, 0)
                                End If
                            End If
                        Next
                        DirectCast(ctl, ListView).EndUpdate()
                    Case (GetType(TabControl).Name)
                        Dim key As String = String.Format("{0}.{1}.selectedindex", frmName, ctl.Name)
                        If blnSave Then
                            SaveSetting(key, DirectCast(ctl, TabControl).SelectedIndex)
                            ' Every page is selected in turn on each save, then the index just
                            ' saved is put back, so the visible tab ends where it was.
                            For Each tabpage As TabPage In DirectCast(ctl, TabControl).TabPages
                                DirectCast(ctl, TabControl).SelectedTab = tabpage
                            Next
                            If Exists(key) Then
                                DirectCast(ctl, TabControl).SelectedIndex = LoadSetting(Of Integer)(key, 0)
                            End If
                        Else
                            For Each tabpage As TabPage In DirectCast(ctl, TabControl).TabPages
                                DirectCast(ctl, TabControl).SelectedTab = tabpage
                            Next
                            If Exists(key) Then
                                DirectCast(ctl, TabControl).SelectedIndex = LoadSetting(Of Integer)(key, 0)
                            Else
                                ' With no stored index, the first tab is selected instead of the
                                ' last page, which the loop above would otherwise leave selected.
                                DirectCast(ctl, TabControl).SelectedIndex = 0
                            End If
                        End If
                End Select
                'Notes

                ' If a control has a tag object of a boolean = false. That control is skipped

                If Not TypeOf ctl Is Form Then
                    ' The prefix grows by obj.Name, the parent's name, not ctl.Name. For example,
                    ' with key "main" on Form1, a SplitContainer split1 inside panel1 is stored as
                    ' "main.Form1.split1.splitterdistance". Nested forms are not descended into.
                    ControlRec(frmName & "." & obj.Name, ctl, blnSave)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Lets Load read only the types that the program writes into the settings file: the
    ''' dictionary itself and the window states, positions and sizes in it.
    ''' </summary>
    Private Class SettingsBinder
        Inherits System.Runtime.Serialization.SerializationBinder

        ''' <summary>
        ''' Matches on the type's full name only and ignores assemblyName. Any name outside this
        ''' list throws, which makes Load fail.
        ''' </summary>
        Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
            For Each typ As Type In {GetType(Dictionary(Of String, Object)), GetType(KeyValuePair(Of String, Object)), EqualityComparer(Of String).Default.GetType,
                                     GetType(FormWindowState), GetType(Drawing.Point), GetType(Drawing.Size)}
                If typ.FullName = typeName Then Return typ
            Next
            Throw New System.Runtime.Serialization.SerializationException("The settings file holds a type that is not a setting: " & typeName)
        End Function
    End Class

    Private Function Exists(ByVal key As String) As Boolean
        If Data.ContainsKey(key) Then
            Return True
        Else
            Return False
        End If
    End Function

    'Supporting classes

    Public Class ItemEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' Holds the same instance as Settings.Data at the time the event was raised.
        ''' </summary>
        Property objData As Dictionary(Of String, Object)

        Public Sub New(ByVal _objData As Dictionary(Of String, Object))
            objData = _objData
        End Sub

    End Class

End Class
