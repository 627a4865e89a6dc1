' Computes a point offset from an insertion point for a cluster. Each function scales a direction
' vector by the arc dimension over a length and reverses it when the matching flag is "S". It then
' returns the insertion point moved by 1.5 times that vector. The two functions repeat the same
' arithmetic and differ only in which vector the returned point follows.
Imports Teigha.Colors
Imports Teigha.Runtime
Imports Teigha.DatabaseServices
Imports Teigha.GraphicsInterface
Imports Teigha.Geometry
Imports Teigha.LayerManager
Imports System.Windows.Forms
Imports Teigha.Windows

Partial Module Module1


    ''' <summary>
    ''' Returns the point along vector_2, so the result depends only on tocka_ins, vector_2,
    ''' S_or_E_2, duljina2 and dimenzija_luka.
    ''' </summary>
    Public Function vrati_tocku_2_1(ByVal dimenzija_luka As Double, ByVal tocka_ins As Point3d, ByVal vector_1 As Point3d, ByVal vector_2 As Point3d, ByVal S_or_E_1 As String, ByVal S_or_E_2 As String, ByVal duljina1 As Double, ByVal duljina2 As Double, ByVal X_ILI_Y As String) As Point3d
        'Fja vraća treću tocku za cluster

        Dim dimx As Double = dimenzija_luka

        Dim dimy As Double = dimenzija_luka

        Dim tocka As Point3d = tocka_ins

        Dim sign_1 As Double = 1

        Dim sign_2 As Double = 1

        ' Only the exact string "S" reverses direction; any other value, including an empty
        ' string, keeps the positive sign.
        If S_or_E_1 = "S" Then
            sign_1 = -1
        Else
            sign_1 = 1
        End If

        If S_or_E_2 = "S" Then
            sign_2 = -1
        Else
            sign_2 = 1
        End If

        Dim korek_1, korek_2 As Double

        ' Example: dimenzija_luka 7 and duljina1 20 give 20*0.7/14 = 1, so the vector keeps its
        ' length; a length of 40 gives 2 and halves it. A length of zero gives a factor of zero,
        ' and the division below then yields infinite or NaN coordinates.
        korek_1 = duljina1 * 0.7 / (dimy * 2)

        korek_2 = duljina2 * 0.7 / (dimy * 2)

        ' Dividing by the factor makes the offset equal to the vector times
        ' 2*dimenzija_luka/(0.7*duljina).
        vector_1 = New Point3d(vector_1.X * (1 / korek_1), vector_1.Y * (1 / korek_1), vector_1.Z * (1 / korek_1))

        vector_2 = New Point3d(vector_2.X * (1 / korek_2), vector_2.Y * (1 / korek_2), vector_2.Z * (1 / korek_2))

        Dim tocka_1, tocka_4, tocka_2, tocka_3 As Point3d

        tocka_1 = New Point3d(tocka_ins.X + vector_1.X * (sign_1), tocka_ins.Y + vector_1.Y * (sign_1), tocka_ins.Z + vector_1.Z * (sign_1))

        tocka_4 = New Point3d(tocka_ins.X + vector_2.X * (sign_2), tocka_ins.Y + vector_2.Y * (sign_2), tocka_ins.Z + vector_2.Z * (sign_2))

        tocka_2 = New Point3d(tocka_ins.X + vector_1.X * 1.5 * (sign_1), tocka_ins.Y + vector_1.Y * 1.5 * (sign_1), tocka_ins.Z + vector_1.Z * 1.5 * (sign_1))


        tocka_3 = New Point3d(tocka_ins.X + vector_2.X * 1.5 * (sign_2), tocka_ins.Y + vector_2.Y * 1.5 * (sign_2), tocka_ins.Z + vector_2.Z * 1.5 * (sign_2))

        ' With vector_2 (1,0,0), a factor of 1 and "S", the result is tocka_ins moved by
        ' (-1.5,0,0).
        Return tocka_3

    End Function


    ''' <summary>
    ''' Uses the same arithmetic as vrati_tocku_2_1, but the result follows vector_1, S_or_E_1 and
    ''' duljina1 instead.
    ''' </summary>
    Public Function vrati_tocku_1_1(ByVal dimenzija_luka As Double, ByVal tocka_ins As Point3d, ByVal vector_1 As Point3d, ByVal vector_2 As Point3d, ByVal S_or_E_1 As String, ByVal S_or_E_2 As String, ByVal duljina1 As Double, ByVal duljina2 As Double, ByVal X_ILI_Y As String) As Point3d
        'Fja vraća treću tocku za cluster

        Dim dimx As Double = dimenzija_luka

        Dim dimy As Double = dimenzija_luka

        Dim tocka As Point3d = tocka_ins

        Dim sign_1 As Double = 1

        Dim sign_2 As Double = 1

        If S_or_E_1 = "S" Then
            sign_1 = -1
        Else
            sign_1 = 1
        End If

        If S_or_E_2 = "S" Then
            sign_2 = -1
        Else
            sign_2 = 1
        End If

        Dim korek_1, korek_2 As Double

        korek_1 = duljina1 * 0.7 / (dimy * 2)

        korek_2 = duljina2 * 0.7 / (dimy * 2)

        vector_1 = New Point3d(vector_1.X * (1 / korek_1), vector_1.Y * (1 / korek_1), vector_1.Z * (1 / korek_1))

        vector_2 = New Point3d(vector_2.X * (1 / korek_2), vector_2.Y * (1 / korek_2), vector_2.Z * (1 / korek_2))

        Dim tocka_1, tocka_4, tocka_2, tocka_3 As Point3d

        tocka_1 = New Point3d(tocka_ins.X + vector_1.X * (sign_1), tocka_ins.Y + vector_1.Y * (sign_1), tocka_ins.Z + vector_1.Z * (sign_1))

        tocka_4 = New Point3d(tocka_ins.X + vector_2.X * (sign_2), tocka_ins.Y + vector_2.Y * (sign_2), tocka_ins.Z + vector_2.Z * (sign_2))

        tocka_2 = New Point3d(tocka_ins.X + vector_1.X * 1.5 * (sign_1), tocka_ins.Y + vector_1.Y * 1.5 * (sign_1), tocka_ins.Z + vector_1.Z * 1.5 * (sign_1))


        tocka_3 = New Point3d(tocka_ins.X + vector_2.X * 1.5 * (sign_2), tocka_ins.Y + vector_2.Y * 1.5 * (sign_2), tocka_ins.Z + vector_2.Z * 1.5 * (sign_2))

        ' The returned point is tocka_ins plus 1.5 times the scaled vector_1, with its sign set by
        ' S_or_E_1.
        Return tocka_2

    End Function


End Module
