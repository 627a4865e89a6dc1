' Stand-in of the CAD program's managed API (DatabaseServices, Geometry), the part that 001's WMS map
' background needs: raster images. An image definition names the image file and lives in the drawing's
' image dictionary; a raster image entity shows it in a rectangle given by its corner and its two sides.
' Text form (see DrawingText.vb): IMAGE file= origin= u= v= [show=0], the sides as x,y,z; reading it
' defines the file's image in the dictionary where it is missing.
#If ACAD Then
Namespace Autodesk.AutoCAD.Geometry
#Else
Namespace Teigha.Geometry
#End If

    ''' <summary>An origin with its X and Y axes (not necessarily unit vectors).</summary>
    Public Structure CoordinateSystem3d
        Friend ReadOnly Origin As Point3d
        Friend ReadOnly Xaxis, Yaxis As Vector3d

        Public Sub New(origin As Point3d, xAxis As Vector3d, yAxis As Vector3d)
            Me.Origin = origin : Me.Xaxis = xAxis : Me.Yaxis = yAxis
        End Sub
    End Structure

End Namespace

#If ACAD Then
Namespace Autodesk.AutoCAD.DatabaseServices
#Else
Namespace Teigha.DatabaseServices
#End If

    ''' <summary>Objects by name, in the order they were set.</summary>
    Partial Public Class DBDictionary
        Inherits DBObject
        Friend Entries As New List(Of KeyValuePair(Of String, ObjectId))

        ''' <summary>Puts the object into the drawing under the name, in place of one set before.</summary>
        Public Function SetAt(searchKey As String, newValue As DBObject) As ObjectId
            Db.TransactionManager.Touch(Me)
            Entries.RemoveAll(Function(kv) String.Equals(kv.Key, searchKey, StringComparison.OrdinalIgnoreCase))
            Dim id = Db.AddObject(newValue, ObjectId)
            Entries.Add(New KeyValuePair(Of String, ObjectId)(searchKey, id))
            Return id
        End Function
    End Class

    Partial Public Class Database
        Friend ImageDictionaryId As ObjectId
    End Class

    Partial Public Class RasterImageDef
        Inherits DBObject
        Public Property SourceFileName As String = ""
        ''' <summary>The image's size in pixels, once loaded.</summary>
        Friend Size As System.Drawing.Size

        Public Shared Function GetImageDictionary(database As Database) As ObjectId
            Return If(database.ImageDictionaryId.IsValid, database.ImageDictionaryId, ObjectId.Null)
        End Function

        Public Shared Function CreateImageDictionary(database As Database) As ObjectId
            database.ImageDictionaryId = database.AddObject(New DBDictionary(), ObjectId.Null)
            Return database.ImageDictionaryId
        End Function

        ''' <summary>Reads the image file, as the CAD does to show it (an error if it is no image).</summary>
        Public Sub Load()
            Using img = System.Drawing.Image.FromFile(SourceFileName)
                Size = img.Size
            End Using
        End Sub
    End Class

    Partial Public Class RasterImage
        Inherits Entity
        Public Property ImageDefId As ObjectId
        Public Property Orientation As CoordinateSystem3d
        Public Property ShowImage As Boolean

        Public Sub AssociateRasterDef(imageDef As RasterImageDef)
            ImageDefId = imageDef.ObjectId
        End Sub

        Friend Overrides ReadOnly Property DxfName As String
            Get
                Return "IMAGE"
            End Get
        End Property

        Friend Overrides Sub WriteTo(f As DwgFields)
            f.Add("file", If(ImageDefId.IsValid, DirectCast(ImageDefId.Db.Objects(ImageDefId.H), RasterImageDef).SourceFileName, ""))
            Dim o = Orientation
            f.Add("origin", o.Origin) : f.Add("u", Point3d.Origin + o.Xaxis) : f.Add("v", Point3d.Origin + o.Yaxis)
            If Not ShowImage Then f.Add("show", False)
        End Sub

        Friend Overrides Sub ReadFrom(f As DwgFields)
            Dim file = If(f.Take("file"), "")
            Orientation = New CoordinateSystem3d(f.TakePoint("origin"), Point3d.Origin.GetVectorTo(f.TakePoint("u")), Point3d.Origin.GetVectorTo(f.TakePoint("v")))
            ShowImage = f.TakeNum("show", 1) <> 0
            Dim dictId = RasterImageDef.GetImageDictionary(f.Db)
            If dictId.IsNull Then dictId = RasterImageDef.CreateImageDictionary(f.Db)
            Dim dict = DirectCast(f.Db.Objects(dictId.H), DBDictionary)
            ImageDefId = dict.Entries.Select(Function(kv) kv.Value).FirstOrDefault(Function(id) DirectCast(f.Db.Objects(id.H), RasterImageDef).SourceFileName = file)
            If ImageDefId.IsNull Then ImageDefId = dict.SetAt(IO.Path.GetFileNameWithoutExtension(file), New RasterImageDef With {.SourceFileName = file})
        End Sub
    End Class

End Namespace
