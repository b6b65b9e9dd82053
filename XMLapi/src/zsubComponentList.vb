''' <summary>
''' Tracks codes as a work queue of pending codes plus a record of processed ones, so each code is
''' handed out at most once. addToDo queues only unseen codes, GetNextItemToProcess takes the oldest
''' pending code and marks it processed, and addHaveProcessed marks a code processed directly and
''' drops it from the queue.
''' </summary>
Public Class zsubComponentList
    Private ToDoList As System.Collections.ArrayList
    Private doneList As System.Collections.ArrayList
    Public Sub New()
        ToDoList = New System.Collections.ArrayList
        doneList = New System.Collections.ArrayList
    End Sub

    ''' <summary>
    ''' Codes that are already processed or already queued are ignored, so the queue holds no
    ''' duplicates.
    ''' </summary>
    Public Sub addToDo(ByVal code As String)
        If doneList.Contains(code) Then
        Else
            If ToDoList.Contains(code) Then
            Else
                ToDoList.Add(code)
            End If
        End If
    End Sub
    Public Sub addHaveProcessed(ByVal code As String)
        If doneList.Contains(code) Then
        Else
            doneList.Add(code)
        End If
        If ToDoList.Contains(code) Then
            ToDoList.Remove(code)
        End If
    End Sub
    ''' <summary>
    ''' Returns Nothing when the queue is empty, so callers check weHaveStuffToDo first.
    ''' </summary>
    Public Function GetNextItemToProcess() As String
        Dim code As String
        If weHaveStuffToDo() Then
            code = CStr(ToDoList(0))
            ToDoList.Remove(code)
            If doneList.Contains(code) Then
            Else
                doneList.Add(code)
            End If

        End If

        Return code

    End Function

    Public Function weHaveStuffToDo() As Boolean
        If ToDoList.Count > 0 Then
            Return True
        Else
            Return False
        End If
    End Function


End Class
