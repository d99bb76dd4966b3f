''' <summary>
''' Keeps a list of keyed worker threads and turns calls made from those workers into events.
''' AddThread builds a ThreadInfo holding a new, unstarted Thread, and the caller must call Start on
''' it. Start passes the ThreadInfo itself to the worker delegate, so the worker can read input and
''' the cancel flag and report back through Progress, ErrorOccured, Complete, Failed or Cancelled.
''' The last three each raise ThreadComplete, remove the entry, and raise AllThreadsComplete once
''' the list is empty. Each event runs synchronously on the thread that called the reporting method,
''' which is usually the worker.
''' </summary>
<Serializable>
Public Class Threading
    'public members

    Public Threads As New List(Of ThreadInfo)
    ''' <summary>
    ''' Raised once for each call to Complete, Failed or Cancelled, with the state telling which of
    ''' the three it was.
    ''' </summary>
    Public Event ThreadComplete As EventHandler(Of ThreadCompleteEventArgs)
    Public Event ThreadProgress As EventHandler(Of ThreadProgressEventArgs)
    Public Event ThreadError As EventHandler(Of ThreadErrorEventArgs)
    ''' <summary>
    ''' Raised only from those three methods when they leave the list empty, never when the list
    ''' simply starts out empty.
    ''' </summary>
    Public Event AllThreadsComplete As EventHandler


    'public functions

    Public Function AddThread(ByVal input As Object, ByVal threadStart As System.Threading.ParameterizedThreadStart, Optional ByVal key As String = Nothing) As ThreadInfo
        If key Is Nothing Then
            key = Guid.NewGuid.ToString
        End If

        For Each t In Threads
            If t.Key = key Then
                Throw (New Exception("Thread key already exists"))
            End If
        Next

        Dim tInfo As New ThreadInfo(key, input, threadStart)
        Threads.Add(tInfo)

        Return tInfo
    End Function

    ''' <summary>
    ''' Returns Nothing for an unknown key, which CancelThread then ignores.
    ''' </summary>
    Public Function FindThread(ByVal key As String) As ThreadInfo
        For Each tInfo As ThreadInfo In Threads
            If tInfo.Key = key Then Return tInfo
        Next
        Return Nothing
    End Function

    Public Sub CancelThread(ByVal key As String)
        CancelThread(FindThread(key))
    End Sub

    Public Sub CancelThread(ByVal tInfo As ThreadInfo)
        If tInfo Is Nothing Then Exit Sub

        ' The flag is set first. With forced cancel, the thread is aborted and Cancelled removes
        ' the entry and raises its events. Otherwise only the flag changes, and the entry stays
        ' until one of the three completion methods is called for it.
        tInfo.cancel = True
        If tInfo.allowforceCancel Then
            tInfo.Thread.Abort()
            Cancelled(tInfo, Nothing, "Cancelled")
        Else
            tInfo.cancel = True
        End If
    End Sub

    Public Sub CancelAll()
        ' Loops backward because a forced cancel removes items from Threads while the loop runs.
        For i As Integer = Threads.Count - 1 To 0 Step -1
            CancelThread(Threads(i))
        Next
    End Sub

    Public Function Count() As Integer
        Return Threads.Count
    End Function

    Public Function AllComplete() As Boolean
        ' Entries that were added but never started count as pending too.
        Return Threads.Count = 0
    End Function

    Public Sub Progress(ByVal tInfo As ThreadInfo, ByVal dblPercent As Double, ByVal strMessage As String, Optional ByVal obj As Object = Nothing)
        ' Progress and ErrorOccured only raise events and leave the list unchanged.
        OnThreadProgress(New ThreadProgressEventArgs(tInfo, dblPercent, strMessage, obj))
    End Sub

    Public Sub ErrorOccured(ByVal tInfo As ThreadInfo, ByVal strMessage As String, ByVal obj As Object)
        OnThreadError(New ThreadErrorEventArgs(tInfo, strMessage, obj))
    End Sub

    Public Sub Complete(ByVal tInfo As ThreadInfo, ByVal objResult As Object, Optional ByVal strMessage As String = "")
        OnThreadComplete(New ThreadCompleteEventArgs(tInfo, ThreadCompleteEventArgs.ThreadState.completed, Now, objResult, strMessage))
        ' The entry is removed after the event, so handlers can still find it with FindThread. A
        ' second completion call for the same ThreadInfo raises ThreadComplete again, and also
        ' AllThreadsComplete if the list is empty.
        Threads.Remove(tInfo)
        CheckIfAllComplete()
    End Sub

    Public Sub Failed(tInfo As ThreadInfo, ByVal objResult As Object, ByVal strError As String)
        OnThreadComplete(New ThreadCompleteEventArgs(tInfo, ThreadCompleteEventArgs.ThreadState.erroroccured, Now, objResult, strError))
        Threads.Remove(tInfo)
        CheckIfAllComplete()
    End Sub

    Public Sub Cancelled(tInfo As ThreadInfo, ByVal objResult As Object, ByVal strMessage As String)
        OnThreadComplete(New ThreadCompleteEventArgs(tInfo, ThreadCompleteEventArgs.ThreadState.cancelled, Now, objResult, strMessage))
        Threads.Remove(tInfo)
        CheckIfAllComplete()
    End Sub

    'protected functions

    Protected Overridable Sub OnThreadComplete(ByVal e As ThreadCompleteEventArgs)
        RaiseEvent ThreadComplete(Me, e)
    End Sub

    Protected Overridable Sub OnThreadProgress(ByVal e As ThreadProgressEventArgs)
        RaiseEvent ThreadProgress(Me, e)
    End Sub

    Protected Overridable Sub OnThreadError(ByVal e As ThreadErrorEventArgs)
        RaiseEvent ThreadError(Me, e)
    End Sub

    Protected Overridable Sub OnAllThreadsComplete()
        RaiseEvent AllThreadsComplete(Me, EventArgs.Empty)
    End Sub

    'private functions

    Private Sub CheckIfAllComplete()
        If Threads.Count = 0 Then
            OnAllThreadsComplete()
        End If
    End Sub

    ''' <summary>
    ''' Only the key, start time, flags and input are serialized, because Thread is excluded.
    ''' </summary>
    <Serializable>
    Public Class ThreadInfo
        Public Key As String
        <NonSerialized>
        Public Thread As System.Threading.Thread
        Public startTime As DateTime
        Public cancel As Boolean
        Public allowforceCancel As Boolean
        Public input As Object

        Public Sub New(ByVal threadKey As String, ByVal data As Object, ByVal threadStart As System.Threading.ParameterizedThreadStart)
            Key = threadKey
            cancel = False
            startTime = Now
            allowforceCancel = False
            input = data
            ' The thread is created here but not started, and startTime is set again when Start
            ' runs.
            Thread = New System.Threading.Thread(threadStart)
        End Sub

        Public Sub Start()
            startTime = Now
            ' As a background thread it doesn't keep the process alive after the foreground
            ' threads end.
            Thread.IsBackground = True
            ' The ThreadInfo becomes the argument of the ParameterizedThreadStart delegate.
            Thread.Start(Me)
        End Sub

    End Class

    Public Class ThreadProgressEventArgs
        Inherits EventArgs

        Property thread As ThreadInfo
        Property Percent As Double
        Property Message As String
        Property result As Object

        Public Sub New(ByVal _thread As ThreadInfo, ByVal dblPercent As Double, ByVal strMessage As String, ByVal obj As Object)
            thread = _thread
            Percent = dblPercent
            Message = strMessage
            result = obj
        End Sub

    End Class

    Public Class ThreadCompleteEventArgs
        Inherits EventArgs
        Property thread As ThreadInfo
        Property endTime As DateTime
        Property result As Object
        Property state As ThreadState
        Property Message As String

        Public Sub New(ByVal _thread As ThreadInfo, ByVal tState As ThreadState, ByVal timeEnd As DateTime, ByVal dResult As Object, Optional ByVal strMessage As String = "")
            thread = _thread
            state = tState
            endTime = timeEnd
            result = dResult
            Message = strMessage
        End Sub

        ''' <summary>
        ''' Stored as a Byte, with cancelled = 0, completed = 1 and erroroccured = 2.
        ''' </summary>
        Public Enum ThreadState As Byte
            cancelled = 0
            completed = 1
            erroroccured = 2
        End Enum

    End Class

    Public Class ThreadErrorEventArgs
        Inherits EventArgs

        Property thread As ThreadInfo
        Property data As Object
        Property Message As String

        Public Sub New(ByVal _thread As ThreadInfo, ByVal strMessage As String, ByVal obj As Object)
            thread = _thread
            Message = strMessage
            data = obj
        End Sub

    End Class


End Class
