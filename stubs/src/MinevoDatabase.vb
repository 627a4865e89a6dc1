' Stand-in of the CAD program's managed API (DatabaseServices), the rest of what 001's sewer network
' needs beyond 005's: entities' linetype and lineweight, block attributes, exploding a block reference,
' copying entities into another drawing (WBLOCK clone), layer colours, draw order to the bottom,
' collections of objects, comparing handles, and views. Text form (see DrawingText.vb): an INSERT's
' attributes as att=TAG:value, one each; reading one defines the attribute in the block where it is
' missing.
#If ACAD Then
Namespace Autodesk.AutoCAD.DatabaseServices
#Else
Namespace Teigha.DatabaseServices
#End If

    Public Enum LineWeight
        ByLayer = -1
    End Enum

    Public Enum DuplicateRecordCloning
        Ignore = 1
    End Enum

    Partial Public Structure Handle
        Public Shared Operator =(a As Handle, b As Handle) As Boolean
            Return a.Value = b.Value
        End Operator

        Public Shared Operator <>(a As Handle, b As Handle) As Boolean
            Return a.Value <> b.Value
        End Operator
    End Structure

    Partial Public Class DBObjectCollection
        Inherits System.Collections.ObjectModel.Collection(Of DBObject)
    End Class

    ''' <summary>Which object each copied one became.</summary>
    Partial Public Class IdMapping
        Friend ReadOnly Pairs As New Dictionary(Of ObjectId, ObjectId)
    End Class

    Partial Public MustInherit Class Entity
        Public Property Linetype As String = "ByLayer"
        Public Property LinetypeScale As Double = 1
        Public Property LineWeight As LineWeight = LineWeight.ByLayer
    End Class

    Partial Public Class LayerTableRecord
        Public Property Color As Colors.Color = Colors.Color.FromColorIndex(Colors.ColorMethod.ByAci, 7)
        Public Property IsFrozen As Boolean
    End Class

    Partial Public Class DrawOrderTable
        ''' <summary>Moves the entities to the start of their block's draw order, so they are drawn first.</summary>
        Public Sub MoveToBottom(ids As ObjectIdCollection)
            Dim btr = DirectCast(Db.Objects(Owner.H), BlockTableRecord)
            Db.TransactionManager.Touch(btr)
            Dim k = 0
            For Each id In ids
                If btr.Entities.Remove(id) Then btr.Entities.Insert(k, id) : k += 1
            Next
        End Sub
    End Class

    ''' <summary>A view: the area of the drawing shown, by its centre and size.</summary>
    Partial Public Class ViewTableRecord
        Inherits SymbolTableRecord
        Public Property CenterPoint As Point2d
        Public Property Width As Double
        Public Property Height As Double
    End Class

    Partial Public Class TransactionManager
        Public Sub AddNewlyCreatedDBObject(obj As DBObject, add As Boolean)
            If TopTransaction IsNot Nothing Then TopTransaction.AddNewlyCreatedDBObject(obj, add)
        End Sub
    End Class

    ''' <summary>An attribute's definition in a block: the tag a reference's attribute answers to.</summary>
    Partial Public Class AttributeDefinition
        Inherits DBText
        Friend Tag As String = ""

        Friend Overrides ReadOnly Property DxfName As String
            Get
                Return "ATTDEF"
            End Get
        End Property

        Friend Overrides Sub WriteTo(f As DwgFields)
            MyBase.WriteTo(f) : f.Add("tag", Tag)
        End Sub

        Friend Overrides Sub ReadFrom(f As DwgFields)
            MyBase.ReadFrom(f) : Tag = If(f.Take("tag"), "")
        End Sub
    End Class

    ''' <summary>A block reference's attribute: its tag and its text.</summary>
    Partial Public Class AttributeReference
        Inherits DBText
        Friend Tag As String = ""

        Friend Overrides ReadOnly Property DxfName As String
            Get
                Return "ATTRIB"
            End Get
        End Property

        Friend Overrides Sub WriteTo(f As DwgFields)
            MyBase.WriteTo(f) : f.Add("tag", Tag)
        End Sub

        Friend Overrides Sub ReadFrom(f As DwgFields)
            MyBase.ReadFrom(f) : Tag = If(f.Take("tag"), "")
        End Sub
    End Class

    Partial Public Class AttributeCollection
        Implements IEnumerable
        Private ReadOnly ids As List(Of ObjectId)

        Friend Sub New(ids As List(Of ObjectId))
            Me.ids = ids
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return ids.Where(Function(id) id.IsValid AndAlso Not id.IsErased).ToList().GetEnumerator()
        End Function
    End Class

    Partial Public Class BlockReference
        ''' <summary>The attributes, in the order of the definitions they fill.</summary>
        Friend Attributes As New List(Of ObjectId)

        Public ReadOnly Property AttributeCollection As AttributeCollection
            Get
                Return New AttributeCollection(Attributes)
            End Get
        End Property

        ''' <summary>Marks the reference as changed in the transaction it was opened in.</summary>
        Public Sub RecordGraphicsModified(setModified As Boolean)
            If setModified AndAlso Db IsNot Nothing Then Db.TransactionManager.Touch(Me)
        End Sub

        ''' <summary>Puts copies of the definition's entities, placed as the reference shows them, into the
        ''' space that holds the reference (which stays).</summary>
        Public Sub ExplodeToOwnerSpace()
            Dim space = DirectCast(Db.Objects(Owner.H), BlockTableRecord), def = DirectCast(Db.Objects(btrId.H), BlockTableRecord)
            Dim m = Matrix3d.Placement(Position, Rotation, Scale, def.Origin)
            For Each id As ObjectId In def
                Dim e = DirectCast(DirectCast(Db.Objects(id.H), Entity).Clone(), Entity)
                e.TransformBy(m)
                space.AppendEntity(e)
            Next
        End Sub

        Friend Sub Rebind(block As ObjectId, attributes As List(Of ObjectId))
            btrId = block : Me.Attributes = attributes
        End Sub

        Private Sub WriteAttributes(f As DwgFields)
            For Each id As ObjectId In AttributeCollection
                Dim a = DirectCast(id.Db.Objects(id.H), AttributeReference)
                f.Add("att", a.Tag & ":" & a.TextString)
            Next
        End Sub

        Private Sub ReadAttributes(f As DwgFields)
            Dim def = DirectCast(f.Db.Objects(btrId.H), BlockTableRecord)
            For Each s In f.TakeAll("att")
                Dim tag = s.Split(":"c)(0)
                Attributes.Add(f.Db.AddObject(New AttributeReference With {.Tag = tag, .TextString = s.Substring(tag.Length + 1), .Position = Position, .Layer = Layer}, ObjectId.Null))
                If Not def.Cast(Of ObjectId)().Any(Function(id) TypeOf f.Db.Objects(id.H) Is AttributeDefinition AndAlso DirectCast(f.Db.Objects(id.H), AttributeDefinition).Tag = tag) Then
                    def.AppendEntity(New AttributeDefinition With {.Tag = tag})
                End If
            Next
        End Sub
    End Class

    Partial Public Class Database
        ''' <summary>The stand-in keeps no undo history; the setting is only kept.</summary>
        Friend UndoRecordingDisabled As Boolean

        Public Sub DisableUndoRecording(disable As Boolean)
            UndoRecordingDisabled = disable
        End Sub

        ''' <summary>Copies the entities into the block record id (of another drawing, as a rule).</summary>
        Public Sub WblockCloneObjects(identifiers As ObjectIdCollection, id As ObjectId, mapping As IdMapping, cloning As DuplicateRecordCloning, deferTranslation As Boolean)
            Dim owner = DirectCast(id.Db.Objects(id.H), BlockTableRecord)
            For Each src In identifiers
                mapping.Pairs(src) = owner.AppendEntity(CloneInto(DirectCast(Objects(src.H), Entity), id.Db))
            Next
        End Sub

        ''' <summary>A copy of the entity for the target drawing, with what it refers to: its XData's
        ''' applications, its layer, a block reference's definition (one of the same name already there is
        ''' kept: DuplicateRecordCloning.Ignore) and its attributes.</summary>
        Private Function CloneInto(e As Entity, target As Database) As Entity
            Dim c = DirectCast(e.Clone(), Entity)
            For Each x In c.XItems.Where(Function(t) t.TypeCode = 1001 AndAlso Not target.RegApps.Has(CStr(t.Value))).ToList()
                target.RegApps.Add(New RegAppTableRecord With {.Name = CStr(x.Value)})
            Next
            If Layers.Has(c.Layer) AndAlso Not target.Layers.Has(c.Layer) Then target.Layers.Add(DirectCast(Objects(Layers(c.Layer).H).Clone(), LayerTableRecord))
            Dim br = TryCast(c, BlockReference)
            If br IsNot Nothing Then
                Dim def = DirectCast(Objects(br.BlockTableRecord.H), BlockTableRecord)
                If Not target.Blocks.Has(def.Name) Then
                    Dim copy As New BlockTableRecord With {.Name = def.Name, .Origin = def.Origin, .Explodable = def.Explodable}
                    target.Blocks.Add(copy)
                    For Each eid As ObjectId In def
                        copy.AppendEntity(CloneInto(DirectCast(Objects(eid.H), Entity), target))
                    Next
                End If
                br.Rebind(target.Blocks(def.Name), br.AttributeCollection.Cast(Of ObjectId)().Select(Function(a) target.AddObject(CloneInto(DirectCast(Objects(a.H), Entity), target), ObjectId.Null)).ToList())
            End If
            Return c
        End Function
    End Class

End Namespace
