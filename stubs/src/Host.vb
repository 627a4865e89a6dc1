' The host program of the CAD stand-in: it plays the CAD program's part for the plug-ins and no more.
'
'     mono CadHost.Teigha.exe [--open drawing] plugin.dll ...      (CadHost.AutoCAD.exe for the AutoCAD names)
'
' It loads each plug-in (as NETLOAD would) and registers its CommandMethods (an instance method runs on one
' instance of its class per document), opens the drawing (text form, DrawingText.vb) or a new one, then
' reads standard input line by line, on a background thread, while the main (STA) thread runs WinForms:
' waiting for a line it keeps pumping window messages, so modeless forms stay alive. A line is
'   - a command name (case-insensitive, leading _ and . ignored): runs the command; its prompts take the
'     next lines (Ask), each prompt and answer is echoed, as are Editor messages; empty line = Enter,
'     ESC = cancel;
'   - DUMP: prints the drawing in its text form; SAVE path / OPEN path write / read that form (OPEN makes
'     a new active document);
'   - CALL Type.Method [args]: runs a Shared or Module routine of a plug-in (args converted to the
'     parameter types; points as x,y,z; quotes for spaces);
'   - SHOW Type: makes that form and shows it modally; SHOW Type.field: shows the form a Shared or Module
'     field (or property) holds; SET Type.field value: sets a Shared or Module field (or property);
'     Type with or without its namespace. SET refuses, with one line and no change, the fields that
'     part 001's licence checks read or set (LicenceFields), so that no check can be passed by it; the
'     modes that commands set after their check stay settable;
'   - QUIT; the end of input also ends the program.
' What SendStringToExecute queues runs next, before further input. A command's exception is printed and
' the host goes on. Tests use the same machinery in-process: Load, Execute, Input, Output, Open,
' NewDocument, DumpText; a prompt with Input empty (and no standard input read) throws
' InvalidOperationException instead of waiting.
#If ACAD Then
Namespace Autodesk.AutoCAD.Host
#Else
Namespace Bricscad.Host
#End If

    Public Module HostProgram
        ''' <summary>Lines still to be read, as typed: the standard input reader or a test fills it.</summary>
        Public ReadOnly Input As New Concurrent.ConcurrentQueue(Of String)
        ''' <summary>Everything echoed: prompts with their answers, messages, DUMP text, errors.</summary>
        Public ReadOnly Output As New Text.StringBuilder
        ''' <summary>Lines queued by SendStringToExecute, taken before Input.</summary>
        Friend ReadOnly Pending As New Queue(Of String)
        Private ReadOnly Commands As New Dictionary(Of String, Reflection.MethodInfo)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly Plugins As New List(Of Reflection.Assembly)
        Private Const AnyMember = Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static Or Reflection.BindingFlags.IgnoreCase
        Private stdinOpen, stdinUsed, quitting As Boolean
        Private depth, docCount As Integer
        Private Const NoInput = "the host's input has no line left for the prompt"
        ''' <summary>What 001's licence checks read or set: their counters, the VIP flags, and the licence
        ''' server's switch, address and e-mail (prov_lic, prov_lic_geomodul).</summary>
        Private ReadOnly LicenceFields As New HashSet(Of String)({"brojac_puta", "brojac_puta_GEOMODUL", "VIPkorisnik",
            "VIPkorisnik_GEOMODUL", "POM_SERVER", "POM_SERVER_TEKST", "POM_SERVER_EMAIL"}, StringComparer.OrdinalIgnoreCase)

        <STAThread>
        Public Sub Main(args As String())
            System.Windows.Forms.Application.SetUnhandledExceptionMode(System.Windows.Forms.UnhandledExceptionMode.CatchException)
            AddHandler System.Windows.Forms.Application.ThreadException, Sub(s, e) Report(e.Exception)
            Try
                Dim i = 0
                While i < args.Length
                    If args(i) = "--open" AndAlso i + 1 < args.Length Then
                        Open(args(i + 1)) : i += 1
                    Else
                        Load(Reflection.Assembly.LoadFrom(IO.Path.GetFullPath(args(i))))
                    End If
                    i += 1
                End While
            Catch ex As System.Exception
                Console.Error.WriteLine("cannot start: " & ex.Message)
                Environment.ExitCode = 2
                Return
            End Try
            If ApplicationServices.Application.DocumentManager.MdiActiveDocument Is Nothing Then NewDocument()
            stdinOpen = True : stdinUsed = True
            Dim reader As New Threading.Thread(
                Sub()
                    Dim l = Console.In.ReadLine()
                    While l IsNot Nothing
                        Input.Enqueue(l.TrimEnd(ChrW(13)))
                        l = Console.In.ReadLine()
                    End While
                    Threading.Volatile.Write(stdinOpen, False)
                End Sub) With {.IsBackground = True}
            reader.Start()
            Do Until quitting
                Dim line = NextLine()
                If line Is Nothing Then Exit Do
                Execute(line)
            Loop
        End Sub

        ''' <summary>Registers the plug-in's CommandMethods and lets CALL / SHOW / SET find its types.</summary>
        Public Sub Load(asm As Reflection.Assembly)
            If Plugins.Contains(asm) Then Return
            If Plugins.Count = 0 Then AddHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf BesidePlugins
            Plugins.Add(asm)
            For Each t In Types(asm)
                For Each m In t.GetMethods(AnyMember Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.DeclaredOnly)
                    For Each a As CommandMethodAttribute In m.GetCustomAttributes(GetType(CommandMethodAttribute), False)
                        Commands(a.GlobalName) = m
                    Next
                Next
            Next
        End Sub

        ''' <summary>A library a plug-in needs is found beside the plug-in, as the CAD program finds it.</summary>
        Private Function BesidePlugins(sender As Object, e As ResolveEventArgs) As Reflection.Assembly
            Dim file = New Reflection.AssemblyName(e.Name).Name & ".dll"
            For Each p In Plugins
                Dim path = IO.Path.Combine(IO.Path.GetDirectoryName(p.Location), file)
                If IO.File.Exists(path) Then Return Reflection.Assembly.LoadFrom(path)
            Next
            Return Nothing
        End Function

        ''' <summary>Runs one line as if typed, then what it queued with SendStringToExecute.</summary>
        Public Sub Execute(line As String)
            If depth = 0 Then quitting = False
            depth += 1
            Try
                Run(line)
                If depth = 1 Then
                    While Pending.Count > 0 AndAlso Not quitting
                        Run(Pending.Dequeue())
                    End While
                End If
            Finally
                depth -= 1
            End Try
        End Sub

        ''' <summary>Reads a drawing's text form into a new document, which becomes the active one.</summary>
        Public Function Open(path As String) As Document
            Return Activate(New Document(DrawingText.Load(IO.File.ReadAllText(path)), path))
        End Function

        Public Function NewDocument() As Document
            docCount += 1
            Return Activate(New Document(New Database(), "Drawing" & docCount & ".dwg"))
        End Function

        ''' <summary>The active drawing in its text form, as DUMP prints it.</summary>
        Public Function DumpText() As String
            Return DrawingText.Save(ActiveDocument.Database)
        End Function

        Private Function Activate(doc As Document) As Document
            ApplicationServices.Application.DocumentManager.MdiActiveDocument = doc
            Return doc
        End Function

        Private ReadOnly Property ActiveDocument As Document
            Get
                Return ApplicationServices.Application.DocumentManager.MdiActiveDocument
            End Get
        End Property

        Friend Sub Echo(text As String)
            Output.Append(text)
            Console.Write(text)
            Console.Out.Flush()
        End Sub

        Private Sub NewLine()
            If Output.Length > 0 AndAlso Output(Output.Length - 1) <> vbLf Then Echo(vbLf)
        End Sub

        ''' <summary>Shows a prompt and takes the next line as its answer, echoed after it. Nothing for ESC
        ''' or the end of input.</summary>
        Friend Function Ask(prompt As String) As String
            NewLine()
            Echo(prompt & " ")
            Dim answer = NextLine()
            Echo(If(answer, "*Cancel*") & vbLf)
            If answer Is Nothing OrElse answer.Trim().Equals("ESC", StringComparison.OrdinalIgnoreCase) Then Return Nothing
            Return answer
        End Function

        ''' <summary>The next line: queued by SendStringToExecute, else typed. Waits pumping window messages.</summary>
        Friend Function NextLine() As String
            Dim l As String = Nothing
            Do
                If Pending.Count > 0 Then Return Pending.Dequeue()
                If Input.TryDequeue(l) Then Return l
                If Not Threading.Volatile.Read(stdinOpen) Then
                    If Input.TryDequeue(l) Then Return l
                    If stdinUsed Then Return Nothing
                    Throw New InvalidOperationException(NoInput)
                End If
                If System.Windows.Forms.Application.OpenForms.Count > 0 Then System.Windows.Forms.Application.DoEvents() ' no display needed without forms
                Threading.Thread.Sleep(5)
            Loop
        End Function

        Private Sub Run(line As String)
            Dim t = line.Trim()
            If t = "" OrElse t.Equals("ESC", StringComparison.OrdinalIgnoreCase) Then Return
            NewLine()
            Echo("Command: " & t & vbLf)
            Dim sp = t.IndexOf(" "c)
            Dim rest = If(sp < 0, "", t.Substring(sp + 1).Trim())
            Try
                Select Case If(sp < 0, t, t.Substring(0, sp)).ToUpperInvariant()
                    Case "QUIT" : quitting = True
                    Case "DUMP" : Echo(DumpText())
                    Case "SAVE" : IO.File.WriteAllText(rest, DumpText()) : ActiveDocument.DocName = rest
                    Case "OPEN" : Open(rest)
                    Case "CALL" : CallRoutine(DwgFields.Split(rest))
                    Case "SHOW" : ShowForm(rest)
                    Case "SET" : SetMember(DwgFields.Split(rest))
                    Case Else : RunCommand(t.TrimStart("_"c, "."c))
                End Select
            Catch ex As System.Exception
                Report(ex)
            End Try
        End Sub

        ''' <summary>Prints the error; a prompt left without input (a test's fault) is thrown on instead.</summary>
        Private Sub Report(ex As System.Exception)
            While TypeOf ex Is Reflection.TargetInvocationException AndAlso ex.InnerException IsNot Nothing
                ex = ex.InnerException
            End While
            If TypeOf ex Is InvalidOperationException AndAlso ex.Message = NoInput Then System.Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(ex).Throw()
            NewLine()
            Echo("Error: " & ex.GetType().FullName & ": " & ex.Message & If(ex.InnerException Is Nothing, "", " <- " & ex.InnerException.Message) & vbLf)
        End Sub

        Private Sub RunCommand(name As String)
            Dim m As Reflection.MethodInfo = Nothing
            If Not Commands.TryGetValue(name, m) Then Echo("Unknown command """ & name & """." & vbLf) : Return
            Dim target As Object = Nothing
            If Not m.IsStatic AndAlso Not ActiveDocument.CommandObjects.TryGetValue(m.DeclaringType, target) Then
                target = Activator.CreateInstance(m.DeclaringType, True)
                ActiveDocument.CommandObjects(m.DeclaringType) = target
            End If
            m.Invoke(target, Nothing)
        End Sub

        Private Sub CallRoutine(args As List(Of String))
            Dim name As String = Nothing
            Dim t = MemberType(args(0), name)
            args.RemoveAt(0)
            Dim m = t.GetMethods(AnyMember).FirstOrDefault(Function(x) x.Name.Equals(name, StringComparison.OrdinalIgnoreCase) AndAlso
                x.GetParameters().Length >= args.Count AndAlso x.GetParameters().Count(Function(p) Not p.IsOptional) <= args.Count)
            If m Is Nothing Then Throw New MissingMethodException(t.Name, name & " with " & args.Count & " argument(s)")
            Dim values = m.GetParameters().Select(Function(p, k) If(k < args.Count, Arg(args(k), p.ParameterType), p.DefaultValue)).ToArray()
            Dim r = m.Invoke(Nothing, values)
            If m.ReturnType IsNot GetType(Void) Then Echo("= " & Convert.ToString(r, Globalization.CultureInfo.InvariantCulture) & vbLf)
        End Sub

        Private Sub ShowForm(spec As String)
            Dim t = FindType(spec)
            Dim form As Object
            If t IsNot Nothing Then
                form = Activator.CreateInstance(t, True)
            Else
                Dim name As String = Nothing
                t = MemberType(spec, name)
                Dim f = t.GetField(name, AnyMember)
                form = If(f IsNot Nothing, f.GetValue(Nothing), t.GetProperty(name, AnyMember).GetValue(Nothing))
            End If
            ApplicationServices.Application.ShowModalDialog(DirectCast(form, System.Windows.Forms.Form))
        End Sub

        Private Sub SetMember(args As List(Of String))
            Dim name As String = Nothing
            Dim t = MemberType(args(0), name)
            If LicenceFields.Contains(name) Then Echo("SET refused: " & args(0) & " is read or set by a licence check." & vbLf) : Return
            Dim value = If(args.Count > 1, args(1), "")
            Dim f = t.GetField(name, AnyMember)
            If f IsNot Nothing Then
                f.SetValue(Nothing, Arg(value, f.FieldType))
            Else
                Dim p = t.GetProperty(name, AnyMember)
                If p Is Nothing Then Throw New MissingMemberException(t.Name, name)
                p.SetValue(Nothing, Arg(value, p.PropertyType))
            End If
        End Sub

        ''' <summary>An argument typed as text, converted to the parameter's type.</summary>
        Private Function Arg(s As String, t As Type) As Object
            If t.IsByRef Then t = t.GetElementType()
            If t Is GetType(String) OrElse t Is GetType(Object) Then Return s
            If t Is GetType(Point3d) Then Return DwgFields.ParsePoint(s)
            If t.IsEnum Then Return [Enum].Parse(t, s, True)
            If t Is GetType(Boolean) Then Return s = "1" OrElse s.Equals("true", StringComparison.OrdinalIgnoreCase)
            Return Convert.ChangeType(s, t, Globalization.CultureInfo.InvariantCulture)
        End Function

        ''' <summary>"Type.member": the plug-in type, and the member's name in name.</summary>
        Private Function MemberType(spec As String, ByRef name As String) As Type
            Dim dot = spec.LastIndexOf("."c)
            Dim t = If(dot > 0, FindType(spec.Substring(0, dot)), Nothing)
            If t Is Nothing Then Throw New TypeLoadException("no plug-in type for " & spec)
            name = spec.Substring(dot + 1)
            Return t
        End Function

        ''' <summary>A type of a loaded plug-in by full name, or else by its name without namespace.</summary>
        Private Function FindType(name As String) As Type
            Dim found As Type = Nothing
            For Each asm In Plugins
                For Each t In Types(asm)
                    If t.FullName.Equals(name, StringComparison.OrdinalIgnoreCase) Then Return t
                    If found Is Nothing AndAlso t.Name.Equals(name, StringComparison.OrdinalIgnoreCase) Then found = t
                Next
            Next
            Return found
        End Function

        Private Function Types(asm As Reflection.Assembly) As Type()
            Try
                Return asm.GetTypes()
            Catch ex As Reflection.ReflectionTypeLoadException
                Return ex.Types.Where(Function(t) t IsNot Nothing).ToArray()
            End Try
        End Function
    End Module

End Namespace
