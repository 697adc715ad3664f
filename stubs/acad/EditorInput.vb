' Stand-in for the host's Autodesk.AutoCAD.EditorInput API: the editor writes to the command line
' and reads the person's answers from its input; objects are picked by their handles.
Imports System.IO
Imports Autodesk.AutoCAD.DatabaseServices

Namespace Autodesk.AutoCAD.EditorInput

    Public Enum PromptStatus
        [Error] = -5001
        Cancel = -5002
        None = 5000
        OK = 5100
    End Enum

    Public Class PromptResult
        Public ReadOnly Property Status As PromptStatus
        Public ReadOnly Property StringResult As String

        Friend Sub New(status As PromptStatus, Optional text As String = Nothing)
            Me.Status = status
            StringResult = text
        End Sub
    End Class

    Public Class PromptEntityResult
        Inherits PromptResult
        Public ReadOnly Property ObjectId As ObjectId

        Friend Sub New(status As PromptStatus, Optional id As ObjectId = Nothing)
            MyBase.New(status)
            ObjectId = id
        End Sub
    End Class

    Public Class PromptSelectionResult
        Inherits PromptResult
        Public ReadOnly Property Value As SelectionSet

        Friend Sub New(status As PromptStatus, Optional value As SelectionSet = Nothing)
            MyBase.New(status)
            Me.Value = value
        End Sub
    End Class

    Public Class PromptEntityOptions
        Public Property Message As String

        Public Sub New(message As String)
            Me.Message = message
        End Sub
    End Class

    Public Class PromptSelectionOptions
    End Class

    Public Class SelectionSet
        Private Shared s_count As Integer
        Private ReadOnly m_ids As ObjectId()

        ''' <summary>The number LISP prints the set by.</summary>
        Friend ReadOnly Number As Integer

        Friend Sub New(ids As ObjectId())
            m_ids = ids
            s_count += 1
            Number = s_count
        End Sub

        Public Function GetObjectIds() As ObjectId()
            Return CType(m_ids.Clone(), ObjectId())
        End Function
    End Class

    Public Class Editor
        Private ReadOnly m_input As TextReader
        Private ReadOnly m_output As TextWriter

        Friend Sub New(input As TextReader, output As TextWriter)
            m_input = input
            m_output = output
        End Sub

        Public Sub WriteMessage(message As String)
            m_output.Write(message)
        End Sub

        ''' <summary>The person's answer, trimmed; Nothing at the end of the input.</summary>
        Private Function Ask(prompt As String) As String
            m_output.Write(prompt)
            Dim answer = m_input.ReadLine()
            m_output.WriteLine()
            Return answer?.Trim()
        End Function

        ''' <summary>
        ''' The whole line is taken as the answer, spaces included; the host's GetString ends the
        ''' answer at the first space unless spaces are allowed.
        ''' </summary>
        Public Function GetString(message As String) As PromptResult
            Dim answer = Ask(message)
            Return If(answer Is Nothing, New PromptResult(PromptStatus.Cancel), New PromptResult(PromptStatus.OK, answer))
        End Function

        Public Function GetEntity(options As PromptEntityOptions) As PromptEntityResult
            Dim ids = Pick(options.Message)
            If ids Is Nothing Then Return New PromptEntityResult(PromptStatus.Cancel)
            If ids.Length <> 1 Then Return New PromptEntityResult(PromptStatus.Error)
            Return New PromptEntityResult(PromptStatus.OK, ids(0))
        End Function

        Public Function GetSelection(options As PromptSelectionOptions) As PromptSelectionResult
            Dim ids = Pick("Select objects: ")
            If ids Is Nothing Then Return New PromptSelectionResult(PromptStatus.Cancel)
            If ids.Length = 0 Then Return New PromptSelectionResult(PromptStatus.Error)
            Return New PromptSelectionResult(PromptStatus.OK, New SelectionSet(ids))
        End Function

        ''' <summary>
        ''' The distinct objects whose handles the person types, separated by spaces; none when
        ''' the answer is empty or names an unknown handle, Nothing at the end of the input.
        ''' </summary>
        Private Function Pick(prompt As String) As ObjectId()
            Dim answer = Ask(prompt)
            If answer Is Nothing Then Return Nothing
            Dim ids As New List(Of ObjectId)
            For Each handle In answer.Split({" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
                Dim id As ObjectId
                If Not HostApplicationServices.WorkingDatabase.TryGetObjectId(handle, id) Then Return New ObjectId() {}
                If Not ids.Contains(id) Then ids.Add(id)
            Next
            Return ids.ToArray()
        End Function
    End Class

End Namespace
