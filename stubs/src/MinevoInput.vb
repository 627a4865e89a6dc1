' Stand-in of the CAD program's managed API (EditorInput), the part that 001's sewer network needs beyond
' 005's: a selection with its own prompt, walking a selection set, asking for an integer (a whole
' number typed on the host's input line, ESC cancels), the current view, and regenerating the display.
#If ACAD Then
Namespace Autodesk.AutoCAD.EditorInput
#Else
Namespace Bricscad.EditorInput
#End If

    Partial Public Class PromptSelectionOptions
        Public Property MessageForAdding As String = "Select objects:"
        Public Property AllowDuplicates As Boolean
    End Class

    Partial Public Class SelectedObject
        Public ReadOnly Property ObjectId As ObjectId

        Friend Sub New(id As ObjectId)
            ObjectId = id
        End Sub
    End Class

    Partial Public Class SelectionSet
        Implements IEnumerable

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return ids.Select(Function(id) New SelectedObject(id)).ToList().GetEnumerator()
        End Function
    End Class

    ''' <summary>By default zero and negative numbers are taken and Enter is not.</summary>
    Partial Public Class PromptIntegerOptions
        Public Property Message As String
        Public Property AllowZero As Boolean = True
        Public Property AllowNegative As Boolean = True
        Public Property AllowNone As Boolean

        Public Sub New(message As String)
            Me.Message = message
        End Sub
    End Class

    Partial Public Class PromptIntegerResult
        Inherits PromptResult
        Public ReadOnly Property Value As Integer

        Friend Sub New(status As PromptStatus, value As Integer)
            MyBase.New(status)
            Me.Value = value
        End Sub
    End Class

    Partial Public Class Editor
        Public Function GetSelection(options As PromptSelectionOptions, filter As SelectionFilter) As PromptSelectionResult
            Return Pick(options.MessageForAdding.Trim(), filter, options.AllowDuplicates)
        End Function

        ''' <summary>Asks until an allowed whole number is typed; Enter gives None where allowed.</summary>
        Public Function GetInteger(options As PromptIntegerOptions) As PromptIntegerResult
            Do
                Dim answer = Host.HostProgram.Ask(options.Message.Trim())
                If answer Is Nothing Then Return New PromptIntegerResult(PromptStatus.Cancel, 0)
                Dim n As Integer
                If answer.Trim() = "" AndAlso options.AllowNone Then
                    Return New PromptIntegerResult(PromptStatus.None, 0)
                ElseIf Not Integer.TryParse(answer.Trim(), n) Then
                    WriteMessage("Requires an integer value." & vbLf)
                ElseIf n = 0 AndAlso Not options.AllowZero Then
                    WriteMessage("Value must not be zero." & vbLf)
                ElseIf n < 0 AndAlso Not options.AllowNegative Then
                    WriteMessage("Value must be positive." & vbLf)
                Else
                    Return New PromptIntegerResult(PromptStatus.OK, n)
                End If
            Loop
        End Function

        ''' <summary>The area shown, kept per document (the stand-in draws nothing): a new drawing shows
        ''' 0,0 to 420,297.</summary>
        Private view As New ViewTableRecord With {.CenterPoint = New Point2d(210, 148.5), .Width = 420, .Height = 297}

        Public Function GetCurrentView() As ViewTableRecord
            Return New ViewTableRecord With {.CenterPoint = view.CenterPoint, .Width = view.Width, .Height = view.Height}
        End Function

        Public Sub SetCurrentView(value As ViewTableRecord)
            view = New ViewTableRecord With {.CenterPoint = value.CenterPoint, .Width = value.Width, .Height = value.Height}
        End Sub

        ''' <summary>The drawing has no view of its own here: its windows are repainted.</summary>
        Public Sub Regen()
            ApplicationServices.Application.UpdateScreen()
        End Sub
    End Class

End Namespace
