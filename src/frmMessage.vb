Imports System
Imports System.Drawing
Imports System.Windows.Forms
Public Class frmMessage
    Public Enum enumMessage As Byte
        'The message box contains a symbol consisting of white X in a circle with a red background.
        typError
        'The message box contains a symbol consisting of an exclamation point in a triangle with a yellow background.
        typExclamation
        'The message box contains a symbol consisting of a lowercase letter i in a circle.
        typInformation
        'The message box contains a symbol consisting of a question mark in a circle.
        'The question mark message icon is no longer recommended because it does not clearly represent a specific type of message and because the phrasing of a message as a question could apply to any message type. In addition, users can confuse the question mark symbol with a Help information symbol. Therefore, do not use this question mark message symbol in your message boxes. The system continues to support its inclusion only for backward compatibility.
        typQuestion
        'The message box contains a symbol consisting of an exclamation point in a triangle with a yellow background.
        typWarning
        'The message box contains a custom symbol
        typCustom
        'No picture
        typNone
    End Enum

    Public Enum enumButton As Byte
        None
        Button1
        Button2
        Button3
    End Enum
    ''' <summary>
    ''' Closing without a button leaves this at None, which each ShowDialog starts from.
    ''' </summary>
    Private _result As enumButton = enumButton.None

    Public ReadOnly Property Result As enumButton
        Get
            Return _result
        End Get
    End Property


    Public Property Button1 As String
        Get
            Return btn1.Text
        End Get
        Set(value As String)
            btn1.Text = value
            ' In Visual Basic, Nothing compares equal to "", so Nothing also hides the button.
            btn1.Visible = value <> ""
        End Set
    End Property

    Public Property Button2 As String
        Get
            Return btn2.Text
        End Get
        Set(value As String)
            btn2.Text = value
            btn2.Visible = value <> ""
        End Set
    End Property

    Public Property Button3 As String
        Get
            Return btn3.Text
        End Get
        Set(value As String)
            btn3.Text = value
            btn3.Visible = value <> ""
        End Set
    End Property

    Public Property CheckText As String
        Get
            Return chk.Text
        End Get
        Set(value As String)
            chk.Text = value
            pnlCheck.Visible = value <> ""
        End Set
    End Property

    Public Property Checked As Boolean
        Get
            Return chk.Checked
        End Get
        Set(value As Boolean)
            chk.Checked = value
        End Set
    End Property

    Public Property Image As Image
        Get
            Return pic.Image
        End Get
        Set(value As Image)
            pic.Image = value
            ' With no image, Panel1 collapses and the message gets the full width.
            splitMain.Panel1Collapsed = value Is Nothing
        End Set
    End Property

    Public Property Title As String
        Get
            Return Text
        End Get
        Set(value As String)
            Text = value
        End Set
    End Property

    Public Property Message As String
        Get
            Return lbl.Text
        End Get
        Set(value As String)
            lbl.Text = value
            UpdateControlSize()
        End Set
    End Property

    Public Overloads Function ShowDialog(owner As Form, strTitle As String, typ As enumMessage, strMessage As String, btn1 As String, Optional btn2 As String = "", Optional btn3 As String = "", Optional strCheckBox As String = "", Optional blnChecked As Boolean = False) As enumButton
        Title = strTitle
        Button1 = btn1
        Button2 = btn2
        Button3 = btn3
        CheckText = strCheckBox
        Checked = blnChecked
        _result = enumButton.None
        ' typCustom matches no case, so Image keeps whatever it held before.
        Select Case typ
            'The message box contains a symbol consisting of white X in a circle with a red background.
            Case enumMessage.typError : Me.Image = SystemIcons.Error.ToBitmap
            'The message box contains a symbol consisting of an exclamation point in a triangle with a yellow background.
            Case enumMessage.typExclamation : Me.Image = SystemIcons.Exclamation.ToBitmap
            'The message box contains a symbol consisting of a lowercase letter i in a circle.
            Case enumMessage.typInformation : Me.Image = SystemIcons.Information.ToBitmap
            'The message box contains a symbol consisting of a question mark in a circle.
            'The question mark message icon is no longer recommended because it does not clearly represent a specific type of message and because the phrasing of a message as a question could apply to any message type. In addition, users can confuse the question mark symbol with a Help information symbol. Therefore, do not use this question mark message symbol in your message boxes. The system continues to support its inclusion only for backward compatibility.
            Case enumMessage.typQuestion : Me.Image = SystemIcons.Question.ToBitmap
            'The message box contains a symbol consisting of an exclamation point in a triangle with a yellow background.
            Case enumMessage.typWarning : Me.Image = SystemIcons.Warning.ToBitmap
            'No picture
            Case enumMessage.typNone : Me.Image = Nothing
        End Select
        ' Message is set last because its setter measures layout that depends on CheckText and on
        ' Image collapsing Panel1.
        Me.Message = strMessage
        Me.ShowDialog(owner)
        Return Me.Result
    End Function

    ''' <summary>
    ''' Escape triggers btn2 through CancelButton and reports Button2. Close ends the modal loop and
    ''' re-enables the forms it disabled; a modal form is not disposed by it, so Result and Checked
    ''' stay readable.
    ''' </summary>
    Private Sub btn_Click(sender As Object, e As EventArgs) Handles btn3.Click, btn2.Click, btn1.Click
        Select Case CType(sender, Button).Name
            Case btn1.Name : _result = enumButton.Button1
            Case btn2.Name : _result = enumButton.Button2
            Case btn3.Name : _result = enumButton.Button3
        End Select
        Me.Close()
    End Sub


    Private Sub UpdateControlSize()
        Dim intButtonsWidth = btn1.Width + btn2.Width + btn3.Width
        Dim intMargins = 5
        Dim intMinWidth = intButtonsWidth + intMargins * btn1.Location.X
        Dim intMaxWidth = 500
        Dim sngTextWidth As Single
        Using g As Graphics = lbl.CreateGraphics
            sngTextWidth = g.MeasureString(lbl.Text, lbl.Font).Width
        End Using
        ' Width is clamped to at most 500 pixels. At designer sizes intMinWidth is 3*150 + 5*495 =
        ' 2925, so the cap of 500 applies there.
        Me.Width = Math.Min(Math.Max(intMinWidth, sngTextWidth), intMaxWidth)
        ' This runs after the width is set because Panel2's width follows the form; its Size holds
        ' that width before the dialog is shown, where Mono's Width is still 0. A MaximumSize
        ' height of 0 leaves height unlimited, so the AutoSize label wraps to this width and grows
        ' taller.
        lbl.MaximumSize = New System.Drawing.Size(splitMain.Panel2.Size.Width - 2 * lbl.Location.X, 0)
        ' Mono's AutoSize label keeps the height of its unwrapped lines; its wrapped size is its minimum.
        lbl.MinimumSize = lbl.GetPreferredSize(lbl.MaximumSize)
        ' pnlCheck is visible only when CheckText is non-empty, so its height is counted only
        ' then.
        If CheckText = "" Then
            ' The client height is at least 125. Adding the difference to Height keeps the title
            ' bar and borders and sizes only the client area.
            Dim intClientHeight = Math.Max(125, splitMain.Location.Y + 2 * lbl.Location.Y + lbl.Height + pnlBottom.Height)
            Me.Height += intClientHeight - Me.ClientSize.Height
        Else
            Dim intClientHeight = Math.Max(125, splitMain.Location.Y + 2 * lbl.Location.Y + lbl.Height + pnlCheck.Height + pnlBottom.Height)
            Me.Height += intClientHeight - Me.ClientSize.Height
        End If
    End Sub


End Class
