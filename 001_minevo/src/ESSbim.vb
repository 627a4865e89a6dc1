Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices

''' <summary>
''' BIM classification of the solids ESS3d makes of pipes and manholes (konvertiraj_u_3d): the
''' solid gets its element type (the number the caller gives for the program version), its name
''' and its description, kept as the solid's "ESSbim" data.
''' </summary>
Public Class ESSbim

    ''' <summary>Classification as the V17 program (ACADVER "20...") takes it.</summary>
    Public Shared Sub cmdMyBimClassifyESSv17(ByVal id As ObjectId, ByVal tip_elementa As Integer, ByVal naziv As String, ByVal opis As String)
        klasificiraj(id, tip_elementa, naziv, opis)
    End Sub

    ''' <summary>Classification as the V18 program (ACADVER "21...") takes it.</summary>
    Public Shared Sub cmdMyBimClassifyESSv18(ByVal id As ObjectId, ByVal tip_elementa As Integer, ByVal naziv As String, ByVal opis As String)
        klasificiraj(id, tip_elementa, naziv, opis)
    End Sub

    Private Shared Sub klasificiraj(ByVal id As ObjectId, ByVal tip_elementa As Integer, ByVal naziv As String, ByVal opis As String)
        Dim db As Database = Application.DocumentManager.MdiActiveDocument.Database
        Using tr As Transaction = db.TransactionManager.StartTransaction
            registriraj_aplikaciju(tr, "ESSbim")
            Dim solid As Entity = tr.GetObject(id, OpenMode.ForWrite)
            Dim vrijednosti(3) As TypedValue
            vrijednosti(0) = New TypedValue(1001, "ESSbim")
            vrijednosti(1) = New TypedValue(1000, tip_elementa.ToString)
            vrijednosti(2) = New TypedValue(1000, naziv)
            vrijednosti(3) = New TypedValue(1000, opis)
            solid.XData = New ResultBuffer(vrijednosti)
            tr.Commit()
        End Using
    End Sub

End Class
