' Stand-in of the CAD program's managed API (ApplicationServices): the application, its open documents
' (each a drawing with its editor, system variables and command line) and its dialogs, shown as real
' forms on the X display. The host program (Host.vb) makes and opens the documents.
#If ACAD Then
Namespace Autodesk.AutoCAD.ApplicationServices
#Else
Namespace Bricscad.ApplicationServices
#End If

    Partial Public NotInheritable Class Application
        Private Shared ReadOnly docs As New DocumentCollection()
        Private Shared ReadOnly main As New Window()

        Public Shared ReadOnly Property DocumentManager As DocumentCollection
            Get
                Return docs
            End Get
        End Property

        Public Shared ReadOnly Property MainWindow As Window
            Get
                Return main
            End Get
        End Property

        ''' <summary>Shows the form modally; the windows it disabled are enabled again however it ends (a
        ''' dialog that only hides itself leaves them disabled on Mono).</summary>
        Public Shared Function ShowModalDialog(formToShow As System.Windows.Forms.Form) As System.Windows.Forms.DialogResult
            Dim enabled = System.Windows.Forms.Application.OpenForms.Cast(Of System.Windows.Forms.Form)().Where(Function(f) f.Enabled).ToList()
            Try
                Return formToShow.ShowDialog()
            Finally
                enabled.ForEach(Sub(f) f.Enabled = True)
            End Try
        End Function

        Public Shared Sub ShowModelessDialog(formToShow As System.Windows.Forms.Form)
            formToShow.Show()
        End Sub

        ''' <summary>System variables are kept per document; an unknown name is an error, as in the CAD.</summary>
        Public Shared Function GetSystemVariable(name As String) As Object
            Dim vars = docs.MdiActiveDocument.Vars
            If Not vars.ContainsKey(name) Then Throw CadError("eInvalidInput: system variable " & name)
            Return vars(name)
        End Function

        Public Shared Sub SetSystemVariable(name As String, value As Object)
            Dim vars = docs.MdiActiveDocument.Vars
            If Not vars.ContainsKey(name) Then Throw CadError("eInvalidInput: system variable " & name)
            vars(name) = value
        End Sub
    End Class

    Partial Public Class DocumentCollection
        Friend ReadOnly Docs As New List(Of Document)
        Private active As Document

        Public Property MdiActiveDocument As Document
            Get
                Return active
            End Get
            Set(value As Document)
                If Not Docs.Contains(value) Then Docs.Add(value)
                If value Is active Then Return
                active = value
                OnBecameCurrent(value)
            End Set
        End Property
    End Class

    Partial Public Class Document
        Private ReadOnly db As Database
        Private ReadOnly ed As Editor
        Friend DocName As String
        ''' <summary>System variables of this document (USERS1-5, ACADVER, STARTUP).</summary>
        Friend ReadOnly Vars As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
            {"USERS1", ""}, {"USERS2", ""}, {"USERS3", ""}, {"USERS4", ""}, {"USERS5", ""}, {"ACADVER", "0.0 stand-in"}, {"STARTUP", 0S}}
        ''' <summary>The one instance per document of each class with instance command methods.</summary>
        Friend ReadOnly CommandObjects As New Dictionary(Of Type, Object)

        Friend Sub New(db As Database, name As String)
            Me.db = db : DocName = name : ed = New Editor(Me)
        End Sub

        Public ReadOnly Property Database As Database
            Get
                Return db
            End Get
        End Property

        Public ReadOnly Property Editor As Editor
            Get
                Return ed
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Return DocName
            End Get
        End Property

        Public Function LockDocument() As DocumentLock
            Return New DocumentLock()
        End Function

        ''' <summary>Queues the text as typed input, to run after what runs now: a space, CR or LF ends a
        ''' line (a command name or an answer), each ESC character is an ESC line.</summary>
        Public Sub SendStringToExecute(command As String, activate As Boolean, wrapUpInactiveDoc As Boolean, echoCommand As Boolean)
            Dim cur As New Text.StringBuilder
            For Each c In command.Replace(vbCrLf, vbCr)
                If c = ChrW(27) OrElse c = " "c OrElse c = vbCr OrElse c = vbLf Then
                    If cur.Length > 0 OrElse c <> ChrW(27) Then Host.HostProgram.Pending.Enqueue(cur.ToString())
                    cur.Clear()
                    If c = ChrW(27) Then Host.HostProgram.Pending.Enqueue("ESC")
                Else
                    cur.Append(c)
                End If
            Next
            If cur.Length > 0 Then Host.HostProgram.Pending.Enqueue(cur.ToString())
        End Sub
    End Class

    ''' <summary>The document is never shared with another process, so the lock guards nothing.</summary>
    Partial Public Class DocumentLock
        Implements IDisposable

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace
