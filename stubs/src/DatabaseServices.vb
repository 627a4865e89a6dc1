' Stand-in of the CAD program's managed API (DatabaseServices): the in-memory drawing. A Database holds
' its objects by handle; ObjectIds name them; tables hold named records; DBObjects carry XData;
' transactions open objects and, unless committed, put back what was changed in them (objects created
' in them are removed again). Entity types live in Entities.vb, the drawing's text form in DrawingText.vb.
#If ACAD Then
Namespace Autodesk.AutoCAD.DatabaseServices
#Else
Namespace Teigha.DatabaseServices
#End If

    Public Enum OpenMode
        ForRead = 0
        ForWrite = 1
        ForNotify = 2
    End Enum

    ''' <summary>DXF group codes, as used in selection filters and XData.</summary>
    Public Enum DxfCode
        [Operator] = -4
        Start = 0
        Text = 1
        BlockName = 2
        LayerName = 8
        Invisible = 60
        Color = 62
        ExtendedDataAsciiString = 1000
        ExtendedDataRegAppName = 1001
        ExtendedDataControlString = 1002
        ExtendedDataLayerName = 1003
        ExtendedDataHandle = 1005
        ExtendedDataXCoordinate = 1010
        ExtendedDataReal = 1040
        ExtendedDataDist = 1041
        ExtendedDataScale = 1042
        ExtendedDataInteger16 = 1070
        ExtendedDataInteger32 = 1071
    End Enum

    ''' <summary>A handle as the CAD shows it: hexadecimal, upper case.</summary>
    Partial Public Structure Handle
        Public ReadOnly Value As Long

        Public Sub New(value As Long)
            Me.Value = value
        End Sub

        Public Overrides Function ToString() As String
            Return Value.ToString("X")
        End Function
    End Structure

    Partial Public Structure ObjectId
        Friend ReadOnly Db As Database
        Friend ReadOnly H As Long

        Friend Sub New(db As Database, h As Long)
            Me.Db = db : Me.H = h
        End Sub

        Public Shared ReadOnly Property Null As ObjectId
            Get
                Return New ObjectId()
            End Get
        End Property

        Public ReadOnly Property IsNull As Boolean
            Get
                Return Db Is Nothing
            End Get
        End Property

        ''' <summary>True while the object it names is in its database.</summary>
        Public ReadOnly Property IsValid As Boolean
            Get
                Return Db IsNot Nothing AndAlso Db.Objects.ContainsKey(H)
            End Get
        End Property

        Public ReadOnly Property IsErased As Boolean
            Get
                Return IsValid AndAlso Db.Objects(H).IsErased
            End Get
        End Property

        Public ReadOnly Property Handle As Handle
            Get
                Return New Handle(H)
            End Get
        End Property

        Public ReadOnly Property Database As Database
            Get
                Return Db
            End Get
        End Property

        ''' <summary>Opens the object in the database's top transaction.</summary>
        Public Function GetObject(mode As OpenMode) As DBObject
            If IsNull OrElse Db.TransactionManager.TopTransaction Is Nothing Then Throw New Runtime.Exception("eNoActiveTransactions")
            Return Db.TransactionManager.TopTransaction.GetObject(Me, mode)
        End Function

        Public Shared Operator =(a As ObjectId, b As ObjectId) As Boolean
            Return a.Db Is b.Db AndAlso a.H = b.H
        End Operator

        Public Shared Operator <>(a As ObjectId, b As ObjectId) As Boolean
            Return Not a = b
        End Operator

        Public Overrides Function ToString() As String
            Return "(" & Handle.ToString() & ")"
        End Function
    End Structure

    Partial Public Class ObjectIdCollection
        Inherits System.Collections.ObjectModel.Collection(Of ObjectId)

        Public Sub New()
        End Sub

        Public Sub New(ids As ObjectId())
            MyBase.New(New List(Of ObjectId)(ids))
        End Sub
    End Class

    Partial Public Structure TypedValue
        Public ReadOnly TypeCode As Short
        Public ReadOnly Value As Object

        Public Sub New(typeCode As Integer, value As Object)
            Me.TypeCode = CShort(typeCode) : Me.Value = value
        End Sub

        Public Overrides Function ToString() As String
            Return "(" & TypeCode & "," & Convert.ToString(Value) & ")"
        End Function
    End Structure

    Partial Public Class ResultBuffer
        Implements IEnumerable, IDisposable
        Friend ReadOnly Items As New List(Of TypedValue)

        Public Sub New(ParamArray values As TypedValue())
            Items.AddRange(values)
        End Sub

        Public Sub Add(value As TypedValue)
            Items.Add(value)
        End Sub

        Public Function AsArray() As TypedValue()
            Return Items.ToArray()
        End Function

        Public Function GetEnumerator() As ResultBufferEnumerator
            Return New ResultBufferEnumerator(Items)
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Partial Public Class ResultBufferEnumerator
        Implements IEnumerator
        Private ReadOnly items As List(Of TypedValue)
        Private i As Integer = -1

        Friend Sub New(items As List(Of TypedValue))
            Me.items = items
        End Sub

        Public ReadOnly Property Current As TypedValue
            Get
                Return items(i)
            End Get
        End Property

        Private ReadOnly Property Current1 As Object Implements IEnumerator.Current
            Get
                Return Current
            End Get
        End Property

        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            i += 1
            Return i < items.Count
        End Function

        Public Sub Reset() Implements IEnumerator.Reset
            i = -1
        End Sub
    End Class

    ''' <summary>Any object of a drawing. Collections a subclass keeps in fields must be Lists (or arrays), so
    ''' that a transaction's snapshot copies them (see CopyState).</summary>
    Partial Public MustInherit Class DBObject
        Implements IDisposable
        Friend Db As Database
        Friend Id As ObjectId
        Friend Owner As ObjectId
        Friend Erased As Boolean
        ''' <summary>All XData, application groups one after another, each starting with its 1001 item.</summary>
        Friend XItems As New List(Of TypedValue)

        Public ReadOnly Property ObjectId As ObjectId
            Get
                Return Id
            End Get
        End Property

        Public ReadOnly Property Handle As Handle
            Get
                Return Id.Handle
            End Get
        End Property

        Public ReadOnly Property Database As Database
            Get
                Return Db
            End Get
        End Property

        Public ReadOnly Property IsErased As Boolean
            Get
                Return Erased
            End Get
        End Property

        Public Sub [Erase]()
            Erased = True
        End Sub

        ''' <summary>Open modes are not tracked: every opened object can be written.</summary>
        Public Sub UpgradeOpen()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

        ''' <summary>Get: all XData or Nothing. Set: each application group given replaces that application's
        ''' XData (a group of the 1001 item alone removes it); other applications keep theirs.</summary>
        Public Property XData As ResultBuffer
            Get
                If XItems.Count = 0 Then Return Nothing
                Return New ResultBuffer(XItems.ToArray())
            End Get
            Set(value As ResultBuffer)
                If value Is Nothing Then Return
                Dim items = value.AsArray()
                Dim i = 0
                While i < items.Length
                    If items(i).TypeCode <> 1001 Then Throw New Runtime.Exception("eBadDxfSequence")
                    Dim app = CStr(items(i).Value)
                    If Db IsNot Nothing AndAlso Not Db.RegApps.Has(app) Then Throw New Runtime.Exception("eRegappIdNotFound")
                    Dim j = i + 1
                    While j < items.Length AndAlso items(j).TypeCode <> 1001
                        j += 1
                    End While
                    Dim at = XGroup(app)
                    If at.Key >= 0 Then XItems.RemoveRange(at.Key, at.Value) Else at = New KeyValuePair(Of Integer, Integer)(XItems.Count, 0)
                    If j > i + 1 Then XItems.InsertRange(at.Key, items.Skip(i).Take(j - i))
                    i = j
                End While
            End Set
        End Property

        Public Function GetXDataForApplication(appName As String) As ResultBuffer
            Dim at = XGroup(appName)
            If at.Key < 0 Then Return Nothing
            Return New ResultBuffer(XItems.GetRange(at.Key, at.Value).ToArray())
        End Function

        ''' <summary>Start and length of an application's group in XItems (start -1 when absent).</summary>
        Friend Function XGroup(appName As String) As KeyValuePair(Of Integer, Integer)
            For i = 0 To XItems.Count - 1
                If XItems(i).TypeCode = 1001 AndAlso String.Equals(CStr(XItems(i).Value), appName, StringComparison.OrdinalIgnoreCase) Then
                    Dim j = i + 1
                    While j < XItems.Count AndAlso XItems(j).TypeCode <> 1001
                        j += 1
                    End While
                    Return New KeyValuePair(Of Integer, Integer)(i, j - i)
                End If
            Next
            Return New KeyValuePair(Of Integer, Integer)(-1, 0)
        End Function

        ''' <summary>A copy of this object's state, for a transaction to put back.</summary>
        Friend Function Snapshot() As DBObject
            Dim c = DirectCast(MemberwiseClone(), DBObject)
            CopyState(Me, c)
            Return c
        End Function

        ''' <summary>Copies every field of src to dst (same class), giving dst its own copies of Lists and arrays.</summary>
        Friend Shared Sub CopyState(src As DBObject, dst As DBObject)
            Dim t = src.GetType()
            While t IsNot GetType(Object)
                For Each f In t.GetFields(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.DeclaredOnly)
                    Dim v = f.GetValue(src)
                    If TypeOf v Is Array Then
                        v = DirectCast(v, Array).Clone()
                    ElseIf TypeOf v Is IList Then
                        v = Activator.CreateInstance(v.GetType(), v)
                    End If
                    f.SetValue(dst, v)
                Next
                t = t.BaseType
            End While
        End Sub
    End Class

    Partial Public MustInherit Class SymbolTableRecord
        Inherits DBObject
        Public Property Name As String = ""
    End Class

    ''' <summary>A table of named records, in the order they were added; names compare case-insensitively.</summary>
    Partial Public MustInherit Class SymbolTable
        Inherits DBObject
        Implements IEnumerable
        Friend Records As New List(Of ObjectId)

        Friend Function Find(name As String) As ObjectId
            For Each id In Records
                If id.IsValid AndAlso Not id.IsErased AndAlso String.Equals(DirectCast(Db.Objects(id.H), SymbolTableRecord).Name, name, StringComparison.OrdinalIgnoreCase) Then Return id
            Next
            Return ObjectId.Null
        End Function

        Public Function Has(name As String) As Boolean
            Return Not Find(name).IsNull
        End Function

        Default Public ReadOnly Property Item(name As String) As ObjectId
            Get
                Dim id = Find(name)
                If id.IsNull Then Throw New Runtime.Exception("eKeyNotFound: " & name)
                Return id
            End Get
        End Property

        Public Function Add(record As SymbolTableRecord) As ObjectId
            If String.IsNullOrEmpty(record.Name) Then Throw New Runtime.Exception("eInvalidInput: no name")
            If Has(record.Name) Then Throw New Runtime.Exception("eDuplicateRecordName: " & record.Name)
            Dim id = Db.AddObject(record, ObjectId)
            Records.Add(id)
            Return id
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Records.Where(Function(r) r.IsValid AndAlso Not r.IsErased).ToList().GetEnumerator()
        End Function
    End Class

    Partial Public Class RegAppTable
        Inherits SymbolTable
    End Class

    Partial Public Class RegAppTableRecord
        Inherits SymbolTableRecord
    End Class

    Partial Public Class BlockTable
        Inherits SymbolTable
    End Class

    ''' <summary>A block definition; the model space is one. Its entities are kept in draw order.</summary>
    Partial Public Class BlockTableRecord
        Inherits SymbolTableRecord
        Implements IEnumerable
        Public Const ModelSpace As String = "*Model_Space"
        Friend Entities As New List(Of ObjectId)
        Private dotId As ObjectId

        Public Function AppendEntity(entity As Entity) As ObjectId
            If Db Is Nothing Then Throw New Runtime.Exception("eNoDatabase")
            Dim id = Db.AddObject(entity, ObjectId)
            Entities.Add(id)
            Return id
        End Function

        Public ReadOnly Property DrawOrderTableId As ObjectId
            Get
                If Not dotId.IsValid Then dotId = Db.AddObject(New DrawOrderTable(), ObjectId)
                Return dotId
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Entities.Where(Function(e) e.IsValid AndAlso Not e.IsErased).ToList().GetEnumerator()
        End Function
    End Class

    Partial Public Class DrawOrderTable
        Inherits DBObject

        ''' <summary>Moves the entities to the end of their block's draw order, so they are drawn last.</summary>
        Public Sub MoveToTop(ids As ObjectIdCollection)
            Dim btr = DirectCast(Db.Objects(Owner.H), BlockTableRecord)
            Db.TransactionManager.Touch(btr)
            For Each id In ids
                If btr.Entities.Remove(id) Then btr.Entities.Add(id)
            Next
        End Sub
    End Class

    Partial Public Class Database
        Friend ReadOnly Objects As New Dictionary(Of Long, DBObject)
        Friend NextHandle As Long = 1
        Friend CurrentLayer As String = "0"
        Private ReadOnly tm As New TransactionManager()
        Private ReadOnly btId, raId, msId As ObjectId

        ''' <summary>A new drawing: block table with the model space, regapp table with ACAD.</summary>
        Friend Sub New()
            btId = AddObject(New BlockTable(), ObjectId.Null)
            raId = AddObject(New RegAppTable(), ObjectId.Null)
            msId = Blocks.Add(New BlockTableRecord With {.Name = BlockTableRecord.ModelSpace})
            RegApps.Add(New RegAppTableRecord With {.Name = "ACAD"})
            InitMore()
            NextHandle = Math.Max(NextHandle, &H20)
        End Sub

        ''' <summary>For other stand-in files that add tables to a new drawing.</summary>
        Partial Private Sub InitMore()
        End Sub

        ''' <summary>Puts a new object into the drawing under the next (or the given) handle.</summary>
        Friend Function AddObject(obj As DBObject, owner As ObjectId, Optional handle As Long = 0) As ObjectId
            If obj.Db IsNot Nothing Then Throw New Runtime.Exception("eAlreadyInDb")
            If handle = 0 Then handle = NextHandle
            If Objects.ContainsKey(handle) Then Throw New Runtime.Exception("eDuplicateHandle: " & Hex(handle))
            NextHandle = Math.Max(NextHandle, handle + 1)
            obj.Db = Me : obj.Id = New ObjectId(Me, handle) : obj.Owner = owner
            Objects(handle) = obj
            tm.Created(obj)
            Return obj.Id
        End Function

        Friend ReadOnly Property Blocks As BlockTable
            Get
                Return DirectCast(Objects(btId.H), BlockTable)
            End Get
        End Property

        Friend ReadOnly Property RegApps As RegAppTable
            Get
                Return DirectCast(Objects(raId.H), RegAppTable)
            End Get
        End Property

        Friend ReadOnly Property ModelSpaceRecord As BlockTableRecord
            Get
                Return DirectCast(Objects(msId.H), BlockTableRecord)
            End Get
        End Property

        ''' <summary>The object with this handle (hex text), or Nothing.</summary>
        Friend Function FromHandle(hex As String) As DBObject
            Dim h As Long
            If Not Long.TryParse(hex, Globalization.NumberStyles.HexNumber, Nothing, h) Then Return Nothing
            Dim o As DBObject = Nothing
            Objects.TryGetValue(h, o)
            Return o
        End Function

        Public ReadOnly Property BlockTableId As ObjectId
            Get
                Return btId
            End Get
        End Property

        Public ReadOnly Property RegAppTableId As ObjectId
            Get
                Return raId
            End Get
        End Property

        Public ReadOnly Property CurrentSpaceId As ObjectId
            Get
                Return msId
            End Get
        End Property

        Public ReadOnly Property TransactionManager As TransactionManager
            Get
                Return tm
            End Get
        End Property
    End Class

    Partial Public Class TransactionManager
        Friend ReadOnly Open As New List(Of Transaction)

        Public Function StartTransaction() As Transaction
            Dim t As New Transaction(Me)
            Open.Add(t)
            Return t
        End Function

        Friend ReadOnly Property TopTransaction As Transaction
            Get
                Return If(Open.Count = 0, Nothing, Open(Open.Count - 1))
            End Get
        End Property

        ''' <summary>Lets the top transaction save the object's state before it changes.</summary>
        Friend Sub Touch(obj As DBObject)
            If TopTransaction IsNot Nothing Then TopTransaction.Save(obj)
        End Sub

        Friend Sub Created(obj As DBObject)
            If TopTransaction IsNot Nothing Then TopTransaction.NewObjects.Add(obj)
        End Sub
    End Class

    ''' <summary>Objects got through a transaction are saved as they were; Commit keeps the changes (a nested
    ''' transaction hands its saved states to the outer one), Abort or Dispose without Commit puts the saved
    ''' states back and removes the objects created meanwhile.</summary>
    Partial Public Class Transaction
        Implements IDisposable
        Private ReadOnly tm As TransactionManager
        Friend ReadOnly Saved As New Dictionary(Of DBObject, DBObject)
        Friend ReadOnly NewObjects As New List(Of DBObject)

        Friend Sub New(tm As TransactionManager)
            Me.tm = tm
        End Sub

        Friend Sub Save(obj As DBObject)
            If obj.Db IsNot Nothing AndAlso Not Saved.ContainsKey(obj) AndAlso Not NewObjects.Contains(obj) Then Saved(obj) = obj.Snapshot()
        End Sub

        Public Function GetObject(id As ObjectId, mode As OpenMode, Optional openErased As Boolean = False) As DBObject
            If id.IsNull Then Throw New Runtime.Exception("eNullObjectId")
            If Not id.IsValid Then Throw New Runtime.Exception("eUnknownHandle: " & id.Handle.ToString())
            Dim obj = id.Db.Objects(id.H)
            If obj.Erased AndAlso Not openErased Then Throw New Runtime.Exception("eWasErased: " & id.Handle.ToString())
            Save(obj)
            Return obj
        End Function

        ''' <summary>Objects are put into the drawing by AppendEntity / SymbolTable.Add, which register them
        ''' with the top transaction; this only catches objects added while no transaction was open.</summary>
        Public Sub AddNewlyCreatedDBObject(obj As DBObject, add As Boolean)
            If add AndAlso obj.Db IsNot Nothing AndAlso Not NewObjects.Contains(obj) Then NewObjects.Add(obj)
        End Sub

        Public Sub Commit()
            If Not tm.Open.Contains(Me) Then Return
            Close()
            Dim outer = tm.TopTransaction
            If outer Is Nothing Then Return
            For Each kv In Saved
                If Not outer.Saved.ContainsKey(kv.Key) AndAlso Not outer.NewObjects.Contains(kv.Key) Then outer.Saved(kv.Key) = kv.Value
            Next
            outer.NewObjects.AddRange(NewObjects)
        End Sub

        Public Sub Abort()
            If Not tm.Open.Contains(Me) Then Return
            Close()
            For Each kv In Saved
                DBObject.CopyState(kv.Value, kv.Key)
            Next
            For Each o In NewObjects
                If o.Db IsNot Nothing Then o.Db.Objects.Remove(o.Id.H)
            Next
        End Sub

        ''' <summary>Ends this transaction; transactions started inside it and still open are aborted first.</summary>
        Private Sub Close()
            While tm.TopTransaction IsNot Me
                tm.TopTransaction.Abort()
            End While
            tm.Open.Remove(Me)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Abort()
        End Sub
    End Class

End Namespace
