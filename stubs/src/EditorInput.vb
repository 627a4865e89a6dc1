' Stand-in of the CAD program's managed API (EditorInput): the command line. Prompts are answered from the
' host's input lines (Host.vb: Ask), messages are echoed; selections are really filtered by SelectionFilter.
#If ACAD Then
Namespace Autodesk.AutoCAD.EditorInput
#Else
Namespace Bricscad.EditorInput
#End If

    Public Enum PromptStatus
        OK
        Cancel
        None
        [Error]
        Keyword
        Modeless
        Other
    End Enum

    Partial Public Class Editor
        Private ReadOnly doc As Document

        Friend Sub New(doc As Document)
            Me.doc = doc
        End Sub

        Public ReadOnly Property Document As Document
            Get
                Return doc
            End Get
        End Property

        Public Sub WriteMessage(message As String, ParamArray parameter As Object())
            Host.HostProgram.Echo(If(parameter.Length = 0, message, String.Format(message, parameter)))
        End Sub

        ''' <summary>Prompt "Select objects:", answered by ALL or by handles separated by spaces. Entities not
        ''' visible can't be picked. Nothing selected (or all filtered out) gives Error, ESC gives Cancel.</summary>
        Public Function GetSelection(Optional filter As SelectionFilter = Nothing) As PromptSelectionResult
            Return Pick("Select objects:", filter, False)
        End Function

        ''' <summary>The selection prompt with its message; an entity named twice is taken twice only when
        ''' duplicates are allowed.</summary>
        Private Function Pick(message As String, filter As SelectionFilter, allowDuplicates As Boolean) As PromptSelectionResult
            Dim answer = Host.HostProgram.Ask(message)
            If answer Is Nothing Then Return New PromptSelectionResult(PromptStatus.Cancel, Nothing)
            Dim db = doc.Database
            Dim picked As New List(Of Entity)
            If answer.Trim().Equals("ALL", StringComparison.OrdinalIgnoreCase) Then
                picked = ModelSpace()
            Else
                For Each word In answer.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
                    Dim e = TryCast(db.FromHandle(word), Entity)
                    If e Is Nothing OrElse e.IsErased OrElse e.Owner <> db.CurrentSpaceId Then
                        WriteMessage("*Invalid selection* " & word & vbLf)
                    ElseIf allowDuplicates OrElse Not picked.Contains(e) Then
                        picked.Add(e)
                    End If
                Next
            End If
            Return Selected(picked.Where(Function(e) e.Visible), filter)
        End Function

        ''' <summary>Every entity of the drawing that passes the filter, without a prompt.</summary>
        Public Function SelectAll(Optional filter As SelectionFilter = Nothing) As PromptSelectionResult
            Return Selected(ModelSpace(), filter)
        End Function

        Private Function ModelSpace() As List(Of Entity)
            Dim db = doc.Database
            Return db.ModelSpaceRecord.Cast(Of ObjectId)().Select(Function(id) TryCast(db.Objects(id.H), Entity)).Where(Function(e) e IsNot Nothing).ToList()
        End Function

        Private Shared Function Selected(entities As IEnumerable(Of Entity), filter As SelectionFilter) As PromptSelectionResult
            Dim ids = entities.Where(Function(e) filter Is Nothing OrElse filter.Matches(e)).Select(Function(e) e.ObjectId).ToArray()
            If ids.Length = 0 Then Return New PromptSelectionResult(PromptStatus.Error, Nothing)
            Return New PromptSelectionResult(PromptStatus.OK, New SelectionSet(ids))
        End Function
    End Class

    Partial Public Class PromptSelectionResult
        Public ReadOnly Property Status As PromptStatus
        Public ReadOnly Property Value As SelectionSet

        Friend Sub New(status As PromptStatus, value As SelectionSet)
            Me.Status = status : Me.Value = value
        End Sub
    End Class

    Partial Public Class SelectionSet
        Private ReadOnly ids As ObjectId()

        Friend Sub New(ids As ObjectId())
            Me.ids = ids
        End Sub

        Public Function GetObjectIds() As ObjectId()
            Return DirectCast(ids.Clone(), ObjectId())
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return ids.Length
            End Get
        End Property
    End Class

    ''' <summary>DXF-style filter: group 0 type, 8 layer, 2 block name, 1 text, 62 colour, 60 invisible,
    ''' 1001 XData application present; strings are wildcard patterns (* ? # @ . [..] ~ `, comma = or,
    ''' case-insensitive); items are and-ed, -4 "&lt;or" .. "or&gt;" (and, xor, not) group them.</summary>
    Partial Public Class SelectionFilter
        Private ReadOnly values As TypedValue()

        Public Sub New(value As TypedValue())
            values = value
        End Sub

        Friend Function Matches(e As Entity) As Boolean
            Return Group(e, 0, "", "and")
        End Function

        Private Function Group(e As Entity, ByRef i As Integer, closer As String, op As String) As Boolean
            Dim r As New List(Of Boolean)
            While i < values.Length
                Dim tv = values(i)
                i += 1
                If tv.TypeCode = -4 Then
                    Dim s = CStr(tv.Value).Trim().ToLowerInvariant()
                    If s = closer Then Exit While
                    If Not {"<and", "<or", "<xor", "<not"}.Contains(s) Then Throw CadError("eInvalidInput: filter operator " & s)
                    r.Add(Group(e, i, s.Substring(1) & ">", s.Substring(1)))
                Else
                    r.Add(Test(e, tv))
                End If
            End While
            Select Case op
                Case "or" : Return r.Contains(True)
                Case "xor" : Return r.Where(Function(b) b).Count() = 1
                Case "not" : Return r.Contains(False)
                Case Else : Return Not r.Contains(False)
            End Select
        End Function

        Private Shared Function Test(e As Entity, tv As TypedValue) As Boolean
            Dim v = Convert.ToString(tv.Value, Globalization.CultureInfo.InvariantCulture)
            Select Case tv.TypeCode
                Case 0 : Return WcMatch(If(TypeOf e Is PolyFaceMesh, "POLYLINE", e.DxfName), v) ' as in DXF, a polyface mesh is a POLYLINE
                Case 8 : Return WcMatch(e.Layer, v)
                Case 2 : Return TypeOf e Is BlockReference AndAlso WcMatch(DirectCast(e, BlockReference).BlockName, v)
                Case 1 : Return TypeOf e Is DBText AndAlso WcMatch(DirectCast(e, DBText).TextString, v)
                Case 62 : Return e.ColorIndex = CInt(tv.Value)
                Case 60 : Return If(e.Visible, 0, 1) = CInt(tv.Value)
                Case 1001 : Return e.XItems.Any(Function(x) x.TypeCode = 1001 AndAlso WcMatch(CStr(x.Value), v))
            End Select
            Throw New NotSupportedException("selection filter group code " & tv.TypeCode & " is not handled by the stand-in")
        End Function

        ''' <summary>The CAD's wildcard match, case-insensitive.</summary>
        Friend Shared Function WcMatch(s As String, pattern As String) As Boolean
            Dim alts As New List(Of KeyValuePair(Of String, Boolean)), rx As New Text.StringBuilder, neg = False
            Dim i = 0
            While i <= pattern.Length
                Dim c = If(i < pattern.Length, pattern(i), ","c)
                Select Case c
                    Case ","c : alts.Add(New KeyValuePair(Of String, Boolean)(rx.ToString(), neg)) : rx.Clear() : neg = False
                    Case "~"c : If rx.Length = 0 AndAlso Not neg Then neg = True Else rx.Append("~")
                    Case "`"c : i += 1 : If i < pattern.Length Then rx.Append(Text.RegularExpressions.Regex.Escape(pattern(i)))
                    Case "*"c : rx.Append(".*")
                    Case "?"c : rx.Append(".")
                    Case "#"c : rx.Append("[0-9]")
                    Case "@"c : rx.Append("[A-Za-z]")
                    Case "."c : rx.Append("[^A-Za-z0-9]")
                    Case "["c
                        Dim j = pattern.IndexOf("]"c, i + 1)
                        If j < 0 Then
                            rx.Append("\[")
                        Else
                            Dim inner = pattern.Substring(i + 1, j - i - 1)
                            rx.Append("[" & If(inner.StartsWith("~"), "^" & inner.Substring(1), inner).Replace("\", "\\") & "]")
                            i = j
                        End If
                    Case Else : rx.Append(Text.RegularExpressions.Regex.Escape(c))
                End Select
                i += 1
            End While
            ' "Line," has an empty alternative; it matches only an empty string.
            Return alts.Any(Function(a) Text.RegularExpressions.Regex.IsMatch(s, "^(?:" & a.Key & ")$", Text.RegularExpressions.RegexOptions.IgnoreCase) Xor a.Value)
        End Function
    End Class

End Namespace
