' Stand-in of the CAD program's managed API (DatabaseServices): the drawing's plain text form, which the
' host's DUMP prints and SAVE / OPEN write and read (DWG can't be had here). One line per model-space
' entity, in draw order:
'
'     [handle] TYPE key=value key=value ... code=value code=value ...
'
' - handle: hexadecimal, as the CAD shows it. OPEN keeps it; without one the next free handle is given
'   (give all handles or none: a handle already in use is an error). Handles below 20 are the tables'.
' - TYPE: the DXF type name: LINE, CIRCLE, POINT, TEXT, INSERT, LWPOLYLINE (and what other files add).
' - common keys: layer= (default 0), color= (ACI, default 256 = by layer), visible=0 for a hidden entity,
'   ltype= (linetype, default ByLayer), ltscale= (linetype scale, default 1), lweight= (lineweight in
'   1/100 mm, default -1 = by layer).
' - geometry keys, points as x,y,z (or x,y):
'     LINE start= end=    CIRCLE center= radius=    POINT pos=
'     TEXT pos= text= height= rot= [width=] [hmode= vmode= align=]  (rotation in radians)
'     INSERT block= pos= rot= scale=   (a block not yet in the drawing is defined, empty, on the fly)
'     LWPOLYLINE closed=0/1 elev= v=x,y[,bulge,startwidth,endwidth] (one v= per vertex)
'     INSERT may carry its attributes, att=TAG:value each (MinevoDatabase.vb); 3DFACE, POLYLINE (3D),
'     PFACE and 3DSOLID are in MinevoEntities.vb, IMAGE in MinevoImages.vb.
' - XData: items in order as group code=value, each application group starting with 1001=AppName
'   (OPEN registers the application): 1000-1009 text, 1010-1013 points, 1040-1042 reals, 1070/1071
'   integers.
' - A value with spaces or quotes, or an empty one, is written in double quotes, a quote inside doubled
'   ("a ""b"""). Numbers use a decimal point. Blank lines and lines starting with # are skipped.
' Example:
'     2A LINE layer=ESS_S_CIJEV color=256 start=0,0,0 end=10,0,0 1001=ESScad 1000=CIJEV 1000="DN 110"
'     2B INSERT layer=0 color=256 block=ESSO_KT pos=10,0,0 rot=0 scale=1 1001=ESScad 1000=x 1040=2.5
'     2C POINT layer=0 color=1 pos=1,2,3
'     2D TEXT layer=KOTE color=256 pos=1,2,0 text=123.45 height=2.5 rot=0
#If ACAD Then
Namespace Autodesk.AutoCAD.DatabaseServices
#Else
Namespace Teigha.DatabaseServices
#End If

    ''' <summary>The key=value fields of one entity line, in order.</summary>
    Friend Class DwgFields
        Friend ReadOnly Db As Database
        Friend ReadOnly Items As New List(Of KeyValuePair(Of String, String))
        Private Shared ReadOnly Inv As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture

        Friend Sub New(db As Database)
            Me.Db = db
        End Sub

        Friend Sub Add(key As String, value As Object)
            Dim s As String
            If TypeOf value Is Point3d Then
                Dim p = DirectCast(value, Point3d)
                s = Num(p.X) & "," & Num(p.Y) & "," & Num(p.Z)
            ElseIf TypeOf value Is Boolean Then
                s = If(CBool(value), "1", "0")
            ElseIf TypeOf value Is Double Then
                s = Num(CDbl(value))
            Else
                s = Convert.ToString(value, Inv)
            End If
            Items.Add(New KeyValuePair(Of String, String)(key, s))
        End Sub

        ''' <summary>The value of the first field with this key, taken out of the list; Nothing if none.</summary>
        Friend Function Take(key As String) As String
            Dim i = Items.FindIndex(Function(kv) String.Equals(kv.Key, key, StringComparison.OrdinalIgnoreCase))
            If i < 0 Then Return Nothing
            Take = Items(i).Value
            Items.RemoveAt(i)
        End Function

        Friend Function TakeAll(key As String) As List(Of String)
            TakeAll = New List(Of String)
            Dim s = Take(key)
            While s IsNot Nothing
                TakeAll.Add(s) : s = Take(key)
            End While
        End Function

        Friend Function TakeNum(key As String, def As Double) As Double
            Dim s = Take(key)
            Return If(s Is Nothing, def, ParseNum(s))
        End Function

        Friend Function TakePoint(key As String) As Point3d
            Return TakePoint(key, Point3d.Origin)
        End Function

        Friend Function TakePoint(key As String, def As Point3d) As Point3d
            Dim s = Take(key)
            Return If(s Is Nothing, def, ParsePoint(s))
        End Function

        Friend Shared Function Num(d As Double) As String
            Return d.ToString("R", Inv)
        End Function

        Friend Shared Function ParseNum(s As String) As Double
            Return Double.Parse(s, Inv)
        End Function

        Friend Shared Function ParsePoint(s As String) As Point3d
            Dim n = s.Split(","c).Select(Function(t) ParseNum(t)).ToArray()
            If n.Length < 2 OrElse n.Length > 3 Then Throw New FormatException("not a point: " & s)
            Return New Point3d(n(0), n(1), If(n.Length = 3, n(2), 0))
        End Function

        Friend Shared Function Quote(s As String) As String
            If s <> "" AndAlso s.IndexOfAny({" "c, """"c, vbTab(0)}) < 0 Then Return s
            Return """" & s.Replace("""", """""") & """"
        End Function

        ''' <summary>Splits a line at spaces outside double quotes; the quotes are taken away ("" inside is one ").</summary>
        Friend Shared Function Split(line As String) As List(Of String)
            Dim tokens As New List(Of String), cur As New Text.StringBuilder, quoted = False, any = False
            Dim i = 0
            While i < line.Length
                Dim c = line(i)
                If c = """"c Then
                    If quoted AndAlso i + 1 < line.Length AndAlso line(i + 1) = """"c Then cur.Append(c) : i += 1 Else quoted = Not quoted
                    any = True
                ElseIf Not quoted AndAlso Char.IsWhiteSpace(c) Then
                    If any Then tokens.Add(cur.ToString())
                    cur.Clear() : any = False
                Else
                    cur.Append(c) : any = True
                End If
                i += 1
            End While
            If any Then tokens.Add(cur.ToString())
            Return tokens
        End Function
    End Class

    Friend Module DrawingText
        Private kindsByName As Dictionary(Of String, Type)

        ''' <summary>Every concrete Entity class of this assembly, by DXF name.</summary>
        Friend ReadOnly Property Kinds As Dictionary(Of String, Type)
            Get
                If kindsByName Is Nothing Then
                    kindsByName = New Dictionary(Of String, Type)(StringComparer.OrdinalIgnoreCase)
                    For Each t In GetType(Entity).Assembly.GetTypes()
                        If t.IsSubclassOf(GetType(Entity)) AndAlso Not t.IsAbstract AndAlso t.GetConstructor(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic, Nothing, Type.EmptyTypes, Nothing) IsNot Nothing Then
                            kindsByName(DirectCast(Activator.CreateInstance(t, True), Entity).DxfName) = t
                        End If
                    Next
                End If
                Return kindsByName
            End Get
        End Property

        Friend Function EntityLine(e As Entity) As String
            Dim f As New DwgFields(e.Db)
            f.Add("layer", e.Layer) : f.Add("color", e.ColorIndex)
            If Not e.Visible Then f.Add("visible", False)
            If e.Linetype <> "ByLayer" Then f.Add("ltype", e.Linetype)
            If e.LinetypeScale <> 1 Then f.Add("ltscale", e.LinetypeScale)
            If e.LineWeight <> LineWeight.ByLayer Then f.Add("lweight", CInt(e.LineWeight))
            e.WriteTo(f)
            For Each tv In e.XItems
                f.Add(tv.TypeCode.ToString(), tv.Value)
            Next
            Return e.Handle.ToString() & " " & e.DxfName & " " & String.Join(" ", f.Items.Select(Function(kv) kv.Key & "=" & DwgFields.Quote(kv.Value)))
        End Function

        ''' <summary>The model space's entities, one line each (see the top of this file).</summary>
        Friend Function Save(db As Database) As String
            Dim sb As New Text.StringBuilder
            For Each id As ObjectId In db.ModelSpaceRecord
                Dim e = TryCast(db.Objects(id.H), Entity)
                If e IsNot Nothing Then sb.Append(EntityLine(e)).Append(vbLf)
            Next
            Return sb.ToString()
        End Function

        Friend Function Load(text As String) As Database
            Dim db As New Database()
            Dim lines = text.Split({vbCrLf, vbLf}, StringSplitOptions.None)
            For Each raw In lines ' handles given in the file stay free: the ones given out go above them
                Dim w = raw.Trim().Split(" "c)(0), h As Long
                If Not Kinds.ContainsKey(w) AndAlso Long.TryParse(w, Globalization.NumberStyles.HexNumber, Nothing, h) Then db.NextHandle = Math.Max(db.NextHandle, h + 1)
            Next
            Dim n = 0
            For Each raw In lines
                n += 1
                Dim line = raw.Trim()
                If line = "" OrElse line.StartsWith("#") Then Continue For
                Try
                    LoadLine(db, line)
                Catch ex As System.Exception
                    Throw New FormatException("drawing line " & n & ": " & ex.Message, ex)
                End Try
            Next
            Return db
        End Function

        Private Sub LoadLine(db As Database, line As String)
            Dim tokens = DwgFields.Split(line)
            Dim k = 0, handle As Long = 0
            If Not Kinds.ContainsKey(tokens(0)) Then handle = Long.Parse(tokens(0), Globalization.NumberStyles.HexNumber) : k = 1
            If tokens.Count <= k OrElse Not Kinds.ContainsKey(tokens(k)) Then Throw New FormatException("unknown entity type")
            Dim e = DirectCast(Activator.CreateInstance(Kinds(tokens(k)), True), Entity)
            Dim f As New DwgFields(db)
            For Each t In tokens.Skip(k + 1)
                Dim eq = t.IndexOf("="c)
                If eq <= 0 Then Throw New FormatException("not key=value: " & t)
                f.Items.Add(New KeyValuePair(Of String, String)(t.Substring(0, eq), t.Substring(eq + 1)))
            Next
            e.Layer = If(f.Take("layer"), "0") : e.ColorIndex = CInt(f.TakeNum("color", 256)) : e.Visible = f.TakeNum("visible", 1) <> 0
            If Not db.Layers.Has(e.Layer) Then db.Layers.Add(New LayerTableRecord With {.Name = e.Layer}) ' a drawing holds the layers of its entities
            e.Linetype = If(f.Take("ltype"), "ByLayer") : e.LinetypeScale = f.TakeNum("ltscale", 1) : e.LineWeight = CType(CInt(f.TakeNum("lweight", -1)), LineWeight)
            e.ReadFrom(f)
            For Each kv In f.Items
                Dim code As Integer
                If Not Integer.TryParse(kv.Key, code) OrElse code < 1000 Then Throw New FormatException("unknown field " & kv.Key & " for " & e.DxfName)
                If code = 1001 AndAlso Not db.RegApps.Has(kv.Value) Then db.RegApps.Add(New RegAppTableRecord With {.Name = kv.Value})
                If e.XItems.Count = 0 AndAlso code <> 1001 Then Throw New FormatException("XData must start with 1001=")
                Dim v As Object = kv.Value
                If code >= 1010 AndAlso code <= 1013 Then v = DwgFields.ParsePoint(kv.Value)
                If code >= 1040 AndAlso code <= 1042 Then v = DwgFields.ParseNum(kv.Value)
                If code = 1070 Then v = Short.Parse(kv.Value)
                If code = 1071 Then v = Integer.Parse(kv.Value)
                e.XItems.Add(New TypedValue(code, v))
            Next
            db.ModelSpaceRecord.Entities.Add(db.AddObject(e, db.CurrentSpaceId, handle))
        End Sub
    End Module

End Namespace
