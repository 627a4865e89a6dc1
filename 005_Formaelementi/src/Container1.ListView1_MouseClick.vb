' Handles clicks on ListView1 and turns the clicked entry into the current selection for the rest
' of Container1. The active category is whichever of Button1 to Button6 has
' UseVisualStyleBackColor set to False. For that category the handler stores the clicked index in
' BROJ_LW1, resets BROJ_LW2 to 0, enables or disables RadioButton3 to RadioButton7 and calls
' ispitaj_boju. It then picks two preview images from the category's image lists and refills
' ListView2 with that entry's size labels, selecting the first one. rotiraj_boks runs last on
' every click that finds a selected item.
Partial Public Class Container1
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Every branch below follows one pattern, keyed on the pair of active category button and
    ''' ListView1.FocusedItem.Index. It writes the index into BROJ_LW1, zeroes BROJ_LW2, sets the
    ''' radio buttons, calls ispitaj_boju, loads PictureBox1 and PictureBox2 from two image lists at
    ''' that same index, and rebuilds ListView2. A pair with no matching branch changes none of this
    ''' state, so the control keeps what the previous click left and only rotiraj_boks runs. For
    ''' example, with Button6 active and the fourth row clicked, ListView2 ends up with 106
    ''' two-number labels such as DN 80x40.
    ''' </summary>
    Private Sub ListView1_MouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListView1.MouseClick
        ' With On Error Resume Next, any statement that throws is skipped and the next one runs,
        ' so a failure never stops the handler and nothing is reported to the user. For example,
        ' if an image list holds fewer images than the clicked index, that PictureBox keeps its
        ' old image. BROJ_LW1, the radio buttons and ListView2 are still updated after the failed
        ' lookup.
        On Error Resume Next
        ' A click that leaves ListView1 with no selected item ends the handler without touching
        ' any state, and rotiraj_boks is not called either. The branches themselves test
        ' FocusedItem.Index, which after a click on a row is that row's position.
        If ListView1.SelectedItems.Count > 0 Then
            ' Button1 block. A category counts as active when its button's UseVisualStyleBackColor
            ' is False. The six category blocks are separate If statements tested in the order
            ' Button1, Button3, Button2, Button4, Button5, Button6. If more than one button were
            ' False at once, each matching block would run, and the last one would leave its
            ' images, BROJ values and size list in place.
            If Button1.UseVisualStyleBackColor = False Then
                ' Button1, first row: 13 sizes from DN 50 to DN 500, the same list as the second
                ' row. In every branch of this handler the literal assigned to BROJ_LW1 equals the
                ' index tested in the If, so BROJ_LW1 ends up as the focused row number.
                If ListView1.FocusedItem.Index = 0 Then
                    ' BROJ_LW1 is class-level state that outlives this call and holds the chosen
                    ' ListView1 row for the active category. Both ispitaj_boju and rotiraj_boks
                    ' run after it has been written.
                    BROJ_LW1 = 0
                    ' BROJ_LW2 is reset to 0 on every change of entry. This matches the first
                    ' ListView2 row that the branch selects at its end, so a size chosen for an
                    ' earlier entry never carries over to the new list.
                    BROJ_LW2 = 0
                    ' RadioButton3, RadioButton4 and RadioButton5 are enabled in every branch of
                    ' this handler, and RadioButton6 and RadioButton7 stay disabled for all
                    ' Button1 entries. Only six pairs enable RadioButton6: Button3 row 4, Button5
                    ' rows 8, 10 and 11, and Button6 rows 3 and 4. Only Button5 row 11 enables
                    ' RadioButton7.
                    RadioButton3.Enabled = True
                    RadioButton4.Enabled = True
                    RadioButton5.Enabled = True
                    RadioButton6.Enabled = False
                    RadioButton7.Enabled = False
                    ' ispitaj_boju runs after BROJ_LW1, BROJ_LW2 and the radio-button states hold
                    ' their new values, but before the pictures and ListView2 change. At that
                    ' moment it still sees the previous entry's images and size list.
                    ispitaj_boju()
                    ' PictureBox1 takes the image at the clicked row's index from ImageList3, so
                    ' ImageList3 needs at least five images for Button1 rows 0 to 4 to show a
                    ' picture. An index past its end throws, and under Resume Next the old picture
                    ' stays.
                    PictureBox1.Image = ImageList3.Images(ListView1.FocusedItem.Index)
                    ' PictureBox2 is filled from ImageListZ at the same index. The two lists are
                    ' read in parallel: position n in each belongs to ListView1 row n.
                    PictureBox2.Image = ImageListZ.Images(ListView1.FocusedItem.Index)
                    Dim lv As New ListViewItem()
                    ' Clearing first keeps ListView2 from accumulating entries across clicks.
                    ' Without it, a second click on the same row would append another 13 labels
                    ' after the first 13.
                    ListView2.Items.Clear()
                    ' Labels appear in ListView2 in the order added, so row 0 is DN 50 and row 12
                    ' is DN 500.
                    lv = ListView2.Items.Add("DN 50")
                    lv = ListView2.Items.Add("DN 65")
                    lv = ListView2.Items.Add("DN 80")
                    lv = ListView2.Items.Add("DN 90")
                    lv = ListView2.Items.Add("DN 100")
                    lv = ListView2.Items.Add("DN 125")
                    lv = ListView2.Items.Add("DN 150")
                    lv = ListView2.Items.Add("DN 200")
                    lv = ListView2.Items.Add("DN 250")
                    lv = ListView2.Items.Add("DN 300")
                    lv = ListView2.Items.Add("DN 350")
                    lv = ListView2.Items.Add("DN 400")
                    lv = ListView2.Items.Add("DN 500")
                    ' ListView2 receives input focus, so the next keystrokes go to the size list
                    ' rather than to ListView1.
                    ListView2.Focus()
                    ' Selecting row 0 of the fresh list lines the selection up with BROJ_LW2 = 0.
                    ' Like any change of ListViewItem.Selected, it raises ListView2's
                    ' selection-change events, whose handlers therefore run after all the state
                    ' above is in place. Item(0) needs a non-empty list, and every branch adds at
                    ' least two labels before this point.
                    ListView2.Items.Item(0).Selected = True
                End If

                ' Button1, second row: identical to row 0 except that BROJ_LW1 becomes 1 and both
                ' pictures come from index 1. The size list is again the 13 labels DN 50 to DN
                ' 500.
                If ListView1.FocusedItem.Index = 1 Then
                    BROJ_LW1 = 1
                    BROJ_LW2 = 0
                    RadioButton3.Enabled = True
                    RadioButton4.Enabled = True
                    RadioButton5.Enabled = True
                    RadioButton6.Enabled = False
                    RadioButton7.Enabled = False
                    ispitaj_boju()
                    PictureBox1.Image = ImageList3.Images(ListView1.FocusedItem.Index)
                    PictureBox2.Image = ImageListZ.Images(ListView1.FocusedItem.Index)
                    Dim lv As New ListViewItem()
                    ListView2.Items.Clear()
                    lv = ListView2.Items.Add("DN 50")
                    lv = ListView2.Items.Add("DN 65")
                    lv = ListView2.Items.Add("DN 80")
                    lv = ListView2.Items.Add("DN 90")
                    lv = ListView2.Items.Add("DN 100")
                    lv = ListView2.Items.Add("DN 125")
                    lv = ListView2.Items.Add("DN 150")
                    lv = ListView2.Items.Add("DN 200")
                    lv = ListView2.Items.Add("DN 250")
                    lv = ListView2.Items.Add("DN 300")
                    lv = ListView2.Items.Add("DN 350")
                    lv = ListView2.Items.Add("DN 400")
                    lv = ListView2.Items.Add("DN 500")
                    ListView2.Focus()
                    ListView2.Items.Item(0).Selected = True
                End If

                ' Button1, third row: the size list grows to 16 labels, the 13 of rows 0 and 1
                ' followed by DN 600, DN 700 and DN 800.
                If ListView1.FocusedItem.Index = 2 Then
                    BROJ_LW1 = 2
                    BROJ_LW2 = 0
                    RadioButton3.Enabled = True
                    RadioButton4.Enabled = True
                    RadioButton5.Enabled = True
                    RadioButton6.Enabled = False
                    RadioButton7.Enabled = False
                    ispitaj_boju()
                    PictureBox1.Image = ImageList3.Images(ListView1.FocusedItem.Index)
                    PictureBox2.Image = ImageListZ.Images(ListView1.FocusedItem.Index)
                    Dim lv As New ListViewItem()
                    ListView2.Items.Clear()
                    lv = ListView2.Items.Add("DN 50")
                    lv = ListView2.Items.Add("DN 65")
                    lv = ListView2.Items.Add("DN 80")
                    lv = ListView2.Items.Add("DN 90")
                    lv = ListView2.Items.Add("DN 100")
                    lv = ListView2.Items.Add("DN 125")
                    lv = ListView2.Items.Add("DN 150")
                    lv = ListView2.Items.Add("DN 200")
                    lv = ListView2.Items.Add("DN 250")
                    lv = ListView2.Items.Add("DN 300")
                    lv = ListView2.Items.Add("DN 350")
                    lv = ListView2.Items.Add("DN 400")
                    lv = ListView2.Items.Add("DN 500")
                    ' These three labels are what separate the lists of rows 2, 3 and 4 from those
                    ' of rows 0 and 1. With them added, ListView2 row 15 is DN 800.
                    lv = ListView2.Items.Add("DN 600")
                    lv = ListView2.Items.Add("DN 700")
                    lv = ListView2.Items.Add("DN 800")
                    ListView2.Focus()
                    ListView2.Items.Item(0).Selected = True
                End If

                ' Button1, fourth row: the same 16 labels, DN 50 to DN 800, with both images taken
                ' at index 3.
                If ListView1.FocusedItem.Index = 3 Then
                    BROJ_LW1 = 3
                    BROJ_LW2 = 0
                    RadioButton3.Enabled = True
                    RadioButton4.Enabled = True
                    RadioButton5.Enabled = True
                    RadioButton6.Enabled = False
                    RadioButton7.Enabled = False
                    ispitaj_boju()
                    PictureBox1.Image = ImageList3.Images(ListView1.FocusedItem.Index)
                    PictureBox2.Image = ImageListZ.Images(ListView1.FocusedItem.Index)
                    Dim lv As New ListViewItem()
                    ListView2.Items.Clear()
                    lv = ListView2.Items.Add("DN 50")
                    lv = ListView2.Items.Add("DN 65")
                    lv = ListView2.Items.Add("DN 80")
                    lv = ListView2.Items.Add("DN 90")
                    lv = ListView2.Items.Add("DN 100")
                    lv = ListView2.Items.Add("DN 125")
                    lv = ListView2.Items.Add("DN 150")
                    lv = ListView2.Items.Add("DN 200")
                    lv = ListView2.Items.Add("DN 250")
                    lv = ListView2.Items.Add("DN 300")
                    lv = ListView2.Items.Add("DN 350")
                    lv = ListView2.Items.Add("DN 400")
                    lv = ListView2.Items.Add("DN 500")
                    lv = ListView2.Items.Add("DN 600")
                    lv = ListView2.Items.Add("DN 700")
                    lv = ListView2.Items.Add("DN 800")
                    ListView2.Focus()
                    ListView2.Items.Item(0).Selected = True
                End If

                ' Button1, fifth and last handled row: the same 16 labels as rows 2 and 3, with
                ' images at index 4. A focused index of 5 or more under Button1 matches no branch,
                ' so only rotiraj_boks reacts to that click.
                If ListView1.FocusedItem.Index = 4 Then
                    BROJ_LW1 = 4
                    BROJ_LW2 = 0
                    RadioButton3.Enabled = True
                    RadioButton4.Enabled = True
                    RadioButton5.Enabled = True
                    RadioButton6.Enabled = False
                    RadioButton7.Enabled = False
                    ispitaj_boju()
                    PictureBox1.Image = ImageList3.Images(ListView1.FocusedItem.Index)
                    PictureBox2.Image = ImageListZ.Images(ListView1.FocusedItem.Index)
                    Dim lv As New ListViewItem()
                    ListView2.Items.Clear()
                    lv = ListView2.Items.Add("DN 50")
                    lv = ListView2.Items.Add("DN 65")
                    lv = ListView2.Items.Add("DN 80")
                    lv = ListView2.Items.Add("DN 90")
                    lv = ListView2.Items.Add("DN 100")
                    lv = ListView2.Items.Add("DN 125")
                    lv = ListView2.Items.Add("DN 150")
                    lv = ListView2.Items.Add("DN 200")
                    lv = ListView2.Items.Add("DN 250")
                    lv = ListView2.Items.Add("DN 300")
                    lv = ListView2.Items.Add("DN 350")
                    lv = ListView2.Items.Add("DN 400")
                    lv = ListView2.Items.Add("DN 500")
                    lv = ListView2.Items.Add("DN 600")
                    lv = ListView2.Items.Add("DN 700")
                    lv = ListView2.Items.Add("DN 800")
                    ListView2.Focus()
                    ListView2.Items.Item(0).Selected = True
                End If
            End If

            ' Button3 block: images come from ImageList2 and ImageListPK, and each of the eight
            ' handled rows, 0 to 7, gets the same 14-label list. These labels differ from
            ' Button1's in the middle of the range. DN 63, DN 75, DN 110, DN 160, DN 315 and DN
            ' 355 stand where Button1 uses DN 65, DN 80, DN 100, DN 150, DN 300 and DN 350, and
            ' the list ends at DN 630.
            If Button3.UseVisualStyleBackColor = False Then
                ' Button3, first row: BROJ_LW1 = 0, PictureBox1 from ImageList2(0), PictureBox2
                ' from ImageListPK(0), and 14 labels from DN 50 to DN 630.
                If ListView1.FocusedItem.Index = 0 Then
                    BROJ_LW1 = 0
                    BROJ_LW2 = 0
                    RadioButton3.Enabled = True
                    RadioButton4.Enabled = True
                    RadioButton5.Enabled = True
                    RadioButton6.Enabled = False
                    RadioButton7.Enabled = False
                    ispitaj_boju()
                    ' ImageList2 is indexed by the ListView1 row, so it needs at least eight
                    ' images to cover Button3 rows 0 to 7. The same holds for ImageListPK on the
                    ' next line.
                    PictureBox1.Image = ImageList2.Images(ListView1.FocusedItem.Index)
                    PictureBox2.Image = ImageListPK.Images(ListView1.FocusedItem.Index)
                    Dim lv1 As New ListViewItem()
                    ListView2.Items.Clear()
                    ' After this rebuild ListView2 has 14 rows, indices 0 to 13. For example, row
                    ' 4 is DN 110 and row 9 is DN 315.
                    lv1 = ListView2.Items.Add("DN 50")
                    lv1 = ListView2.Items.Add("DN 63")
                    lv1 = ListView2.Items.Add("DN 75")
                    lv1 = ListView2.Items.Add("DN 90")
                    lv1 = ListView2.Items.Add("DN 110")
                    lv1 = ListView2.Items.Add("DN 125")
                    lv1 = ListView2.Items.Add("DN 160")
                    lv1 = ListView2.Items.Add("DN 200")
                    lv1 = ListView2.Items.Add("DN 250")
                    lv1 = ListView2.Items.Add("DN 315")
                    lv1 = ListView2.Items.Add("DN 355")
                    lv1 = ListView2.Items.Add("DN 400")
                    lv1 = ListView2.Items.Add("DN 500")
                    lv1 = ListView2.Items.Add("DN 630")
                    ListView2.Focus()
                    ListView2.Items.Item(0).Selected = True
                End If

                ' Button3, second row: only BROJ_LW1, set to 1, and the image index differ from
                ' row 0.
                If ListView1.FocusedItem.Index = 1 Then
                    BROJ_LW1 = 1
                    BROJ_LW2 = 0
                    RadioButton3.Enabled = True
                    RadioButton4.Enabled = True
                    RadioButton5.Enabled = True
                    RadioButton6.Enabled = False
                    RadioButton7.Enabled = False
                    ispitaj_boju()
                    ' For this row the lookups are ImageList2(1) and ImageListPK(1). A shorter
                    ' list leaves its picture box unchanged under Resume Next.
                    PictureBox1.Image = ImageList2.Images(ListView1.FocusedItem.Index)
                    PictureBox2.Image = ImageListPK.Images(ListView1.FocusedItem.Index)
                    Dim lv1 As New ListViewItem()
                    ListView2.Items.Clear()
                    lv1 = ListView2.Items.Add("DN 50")
                    lv1 = ListView2.Items.Add("DN 63")
                    lv1 = ListView2.Items.Add("DN 75")
                    lv1 = ListView2.Items.Add("DN 90")
                    lv1 = ListView2.Items.Add("DN 110")
                    lv1 = ListView2.Items.Add("DN 125")
                    lv1 = ListView2.Items.Add("DN 160")
                    lv1 = ListView2.Items.Add("DN 200")
                    lv1 = ListView2.Items.Add("DN 250")
                    lv1 = ListView2.Items.Add("DN 315")
                    lv1 = ListView2.Items.Add("DN 355")
                    lv1 = ListView2.Items.Add("DN 400")
                    lv1 = ListView2.Items.Add("DN 500")
                    lv1 = ListView2.Items.Add("DN 630")
                    ListView2.Focus()
                    ListView2.Items.Item(0).Selected = True
                End If

                ' Button3, third row: BROJ_LW1 = 2, images at index 2, and the same 14 labels.
                If ListView1.FocusedItem.Index = 2 Then
                    BROJ_LW1 = 2
                    BROJ_LW2 = 0
                    RadioButton3.Enabled = True
                    RadioButton4.Enabled = True
                    RadioButton5.Enabled = True
                    RadioButton6.Enabled = False
                    RadioButton7.Enabled = False
                    ispitaj_boju()
                    PictureBox1.Image = ImageList2.Images(ListView1.FocusedItem.Index)
                    PictureBox2.Image = ImageListPK.Images(ListView1.FocusedItem.Index)
                    Dim lv1 As New ListViewItem()
                    ListView2.Items.Clear()
                    lv1 = ListView2.Items.Add("DN 50")
                    lv1 = ListView2.Items.Add("DN 63")
                    lv1 = ListView2.Items.Add("DN 75")
                    lv1 = ListView2.Items.Add("DN 90")
                    lv1 = ListView2.Items.Add("DN 110")
                    lv1 = ListView2.Items.Add("DN 125")
                    lv1 = ListView2.Items.Add("DN 160")
                    lv1 = ListView2.Items.Add("DN 200")
                    lv1 = ListView2.Items.Add("DN 250")
                    lv1 = ListView2.Items.Add("DN 315")
                    lv1 = ListView2.Items.Add("DN 355")
                    lv1 = ListView2.Items.Add("DN 400")
                    lv1 = ListView2.Items.Add("DN 500")
                    lv1 = ListView2.Items.Add("DN 630")
                    ListView2.Focus()
                    ListView2.Items.Item(0).Selected = True
                End If

                ' Button3, fourth row: BROJ_LW1 = 3, images at index 3, and the same 14 labels.
                If ListView1.FocusedItem.Index = 3 Then
                    BROJ_LW1 = 3
                    BROJ_LW2 = 0
                    RadioButton3.Enabled = True
                    RadioButton4.Enabled = True
                    RadioButton5.Enabled = True
                    RadioButton6.Enabled = False
                    RadioButton7.Enabled = False
                    ispitaj_boju()
                    PictureBox1.Image = ImageList2.Images(ListView1.FocusedItem.Index)
                    PictureBox2.Image = ImageListPK.Images(ListView1.FocusedItem.Index)
                    Dim lv1 As New ListViewItem()
                    ListView2.Items.Clear()
                    lv1 = ListView2.Items.Add("DN 50")
                    lv1 = ListView2.Items.Add("DN 63")
                    lv1 = ListView2.Items.Add("DN 75")
                    lv1 = ListView2.Items.Add("DN 90")
                    lv1 = ListView2.Items.Add("DN 110")
                    lv1 = ListView2.Items.Add("DN 125")
                    lv1 = ListView2.Items.Add("DN 160")
                    lv1 = ListView2.Items.Add("DN 200")
                    lv1 = ListView2.Items.Add("DN 250")
                    lv1 = ListView2.Items.Add("DN 315")
                    lv1 = ListView2.Items.Add("DN 355")
                    lv1 = ListView2.Items.Add("DN 400")
                    lv1 = ListView2.Items.Add("DN 500")
                    lv1 = ListView2.Items.Add("DN 630")
                    ListView2.Focus()
                    ListView2.Items.Item(0).Selected = True
                End If

                ' Button3, fifth row: the only Button3 entry that enables RadioButton6. The size
                ' list and the way images are looked up match the other Button3 rows.
                If ListView1.FocusedItem.Index = 4 Then
                    BROJ_LW1 = 4
                    BROJ_LW2 = 0
                    RadioButton3.Enabled = True
                    RadioButton4.Enabled = True
                    RadioButton5.Enabled = True
                    ' Within Button3, RadioButton6 is switched on only here, and every other
                    ' Button3 row switches it off again.
                    RadioButton6.Enabled = True
                    RadioButton7.Enabled = False
                    ispitaj_boju()
                    PictureBox1.Image = ImageList2.Images(ListView1.FocusedItem.Index)
                    PictureBox2.Image = ImageListPK.Images(ListView1.FocusedItem.Index)
                    Dim lv1 As New ListViewItem()
                    ListView2.Items.Clear()
                    lv1 = ListView2.Items.Add("DN 50")
                    lv1 = ListView2.Items.Add("DN 63")
                    lv1 = ListView2.Items.Add("DN 75")
                    lv1 = ListView2.Items.Add("DN 90")
                    lv1 = ListView2.Items.Add("DN 110")
                    lv1 = ListView2.Items.Add("DN 125")
                    lv1 = ListView2.Items.Add("DN 160")
                    lv1 = ListView2.Items.Add("DN 200")
                    lv1 = ListView2.Items.Add("DN 250")
                    lv1 = ListView2.Items.Add("DN 315")
                    lv1 = ListView2.Items.Add("DN 355")
                    lv1 = ListView2.Items.Add("DN 400")
                    lv1 = ListView2.Items.Add("DN 500")
                    lv1 = ListView2.Items.Add("DN 630")
                    ListView2.Focus()
                    ListView2.Items.Item(0).Selected = True
                End If

                ' Button3, sixth row: RadioButton6 returns to disabled, which undoes the enabling
                ' left by an earlier click on row 4.
                If ListView1.FocusedItem.Index = 5 Then
                    BROJ_LW1 = 5
                    BROJ_LW2 = 0
                    RadioButton3.Enabled = True
                    RadioButton4.Enabled = True
                    RadioButton5.Enabled = True
                    RadioButton6.Enabled = False
                    RadioButton7.Enabled = False
                    ispitaj_boju()
                    PictureBox1.Image = ImageList2.Images(ListView1.FocusedItem.Index)
                    PictureBox2.Image = ImageListPK.Images(ListView1.FocusedItem.Index)
                    Dim lv1 As New ListViewItem()
                    ListView2.Items.Clear()
                    lv1 = ListView2.Items.Add("DN 50")
                    lv1 = ListView2.Items.Add("DN 63")
                    lv1 = ListView2.Items.Add("DN 75")
                    lv1 = ListView2.Items.Add("DN 90")
                    lv1 = ListView2.Items.Add("DN 110")
                    lv1 = ListView2.Items.Add("DN 125")
                    lv1 = ListView2.Items.Add("DN 160")
                    lv1 = ListView2.Items.Add("DN 200")
                    lv1 = ListView2.Items.Add("DN 250")
                    lv1 = ListView2.Items.Add("DN 315")
                    lv1 = ListView2.Items.Add("DN 355")
                    lv1 = ListView2.Items.Add("DN 400")
                    lv1 = ListView2.Items.Add("DN 500")
                    lv1 = ListView2.Items.Add("DN 630")
                    ListView2.Focus()
                    ListView2.Items.Item(0).Selected = True
                End If

                ' Button3, seventh row: BROJ_LW1 = 6, images at index 6, and the same 14 labels.
                If ListView1.FocusedItem.Index = 6 Then
                    BROJ_LW1 = 6
                    BROJ_LW2 = 0
                    RadioButton3.Enabled = True
                    RadioButton4.Enabled = True
                    RadioButton5.Enabled = True
                    RadioButton6.Enabled = False
                    RadioButton7.Enabled = False
                    ispitaj_boju()
                    PictureBox1.Image = ImageList2.Images(ListView1.FocusedItem.Index)
                    PictureBox2.Image = ImageListPK.Images(ListView1.FocusedItem.Index)
                    Dim lv1 As New ListViewItem()
                    ListView2.Items.Clear()
                    lv1 = ListView2.Items.Add("DN 50")
                    lv1 = ListView2.Items.Add("DN 63")
                    lv1 = ListView2.Items.Add("DN 75")
                    lv1 = ListView2.Items.Add("DN 90")
                    lv1 = ListView2.Items.Add("DN 110")
                    lv1 = ListView2.Items.Add("DN 125")
                    lv1 = ListView2.Items.Add("DN 160")
                    lv1 = ListView2.Items.Add("DN 200")
                    lv1 = ListView2.Items.Add("DN 250")
                    lv1 = ListView2.Items.Add("DN 315")
                    lv1 = ListView2.Items.Add("DN 355")
                    lv1 = ListView2.Items.Add("DN 400")
                    lv1 = ListView2.Items.Add("DN 500")
                    lv1 = ListView2.Items.Add("DN 630")
                    ListView2.Focus()
                    ListView2.Items.Item(0).Selected = True
                End If

                ' Button3, eighth and last handled row. Rows 8 and above under Button3 fall
                ' through every test and keep the previous state.
                If ListView1.FocusedItem.Index = 7 Then
                    BROJ_LW1 = 7
                    BROJ_LW2 = 0
                    RadioButton3.Enabled = True
                    RadioButton4.Enabled = True
                    RadioButton5.Enabled = True
                    RadioButton6.Enabled = False
                    RadioButton7.Enabled = False
                    ispitaj_boju()
                    PictureBox1.Image = ImageList2.Images(ListView1.FocusedItem.Index)
                    PictureBox2.Image = ImageListPK.Images(ListView1.FocusedItem.Index)
                    Dim lv1 As New ListViewItem()
                    ListView2.Items.Clear()
                    lv1 = ListView2.Items.Add("DN 50")
                    lv1 = ListView2.Items.Add("DN 63")
                    lv1 = ListView2.Items.Add("DN 75")
                    lv1 = ListView2.Items.Add("DN 90")
                    lv1 = ListView2.Items.Add("DN 110")
                    lv1 = ListView2.Items.Add("DN 125")
                    lv1 = ListView2.Items.Add("DN 160")
                    lv1 = ListView2.Items.Add("DN 200")
                    lv1 = ListView2.Items.Add("DN 250")
                    lv1 = ListView2.Items.Add("DN 315")
                    lv1 = ListView2.Items.Add("DN 355")
                    lv1 = ListView2.Items.Add("DN 400")
                    lv1 = ListView2.Items.Add("DN 500")
                    lv1 = ListView2.Items.Add("DN 630")
                    ListView2.Focus()
                    ListView2.Items.Item(0).Selected = True
                End If
            End If

            ' Button2 block: images come from ImageList5 and ImageListV, and three rows are
            ' handled. Its lists start at DN 200, above the first label of any other category, so
            ' the selected ListView2 row 0 is DN 200 here.
            If Button2.UseVisualStyleBackColor = False Then
                ' Button2, first row: the longest Button2 list, 16 labels from DN 200 to DN 1800.
                ' Rows 1 and 2 stop at DN 800.
                If ListView1.FocusedItem.Index = 0 Then
                    BROJ_LW1 = 0
                    BROJ_LW2 = 0
                    RadioButton3.Enabled = True
                    RadioButton4.Enabled = True
                    RadioButton5.Enabled = True
                    RadioButton6.Enabled = False
                    RadioButton7.Enabled = False
                    ispitaj_boju()
                    ' Button2 pairs ImageList5 for PictureBox1 with ImageListV for PictureBox2.
                    ' Both need at least three images for rows 0 to 2.
                    PictureBox1.Image = ImageList5.Images(ListView1.FocusedItem.Index)
                    PictureBox2.Image = ImageListV.Images(ListView1.FocusedItem.Index)
                    Dim lv2 As New ListViewItem()
                    ' Clearing drops whatever list the previous click built, even one from another
                    ' category. For example, a 16-label Button1 list is fully replaced by these 16
                    ' labels.
                    ListView2.Items.Clear()
                    lv2 = ListView2.Items.Add("DN 200")
                    lv2 = ListView2.Items.Add("DN 250")
                    lv2 = ListView2.Items.Add("DN 300")
                    lv2 = ListView2.Items.Add("DN 350")
                    lv2 = ListView2.Items.Add("DN 400")
                    lv2 = ListView2.Items.Add("DN 450")
                    lv2 = ListView2.Items.Add("DN 500")
                    lv2 = ListView2.Items.Add("DN 600")
                    lv2 = ListView2.Items.Add("DN 700")
                    lv2 = ListView2.Items.Add("DN 800")
                    ' DN 900 to DN 1800 are the six labels that rows 1 and 2 of Button2 do not
                    ' receive.
                    lv2 = ListView2.Items.Add("DN 900")
                    lv2 = ListView2.Items.Add("DN 1000")
                    lv2 = ListView2.Items.Add("DN 1200")
                    lv2 = ListView2.Items.Add("DN 1400")
                    lv2 = ListView2.Items.Add("DN 1600")
                    lv2 = ListView2.Items.Add("DN 1800")
                    ListView2.Focus()
                    ListView2.Items.Item(0).Selected = True
                End If

                ' Button2, second row: 10 labels from DN 200 to DN 800, the first ten of row 0's
                ' list in the same order.
                If ListView1.FocusedItem.Index = 1 Then
                    BROJ_LW1 = 1
                    BROJ_LW2 = 0
                    RadioButton3.Enabled = True
                    RadioButton4.Enabled = True
                    RadioButton5.Enabled = True
                    RadioButton6.Enabled = False
                    RadioButton7.Enabled = False
                    ispitaj_boju()
                    PictureBox1.Image = ImageList5.Images(ListView1.FocusedItem.Index)
                    PictureBox2.Image = ImageListV.Images(ListView1.FocusedItem.Index)
                    Dim lv2 As New ListViewItem()
                    ListView2.Items.Clear()
                    lv2 = ListView2.Items.Add("DN 200")
                    lv2 = ListView2.Items.Add("DN 250")
                    lv2 = ListView2.Items.Add("DN 300")
                    lv2 = ListView2.Items.Add("DN 350")
                    lv2 = ListView2.Items.Add("DN 400")
                    lv2 = ListView2.Items.Add("DN 450")
                    lv2 = ListView2.Items.Add("DN 500")
                    lv2 = ListView2.Items.Add("DN 600")
                    lv2 = ListView2.Items.Add("DN 700")
                    lv2 = ListView2.Items.Add("DN 800")
                    ListView2.Focus()
                    ListView2.Items.Item(0).Selected = True
                End If

                ' Button2, third and last handled row: the same 10 labels as row 1. A focused
                ' index of 3 or more under Button2 leaves the previous state.
                If ListView1.FocusedItem.Index = 2 Then
                    BROJ_LW1 = 2
                    BROJ_LW2 = 0
                    RadioButton3.Enabled = True
                    RadioButton4.Enabled = True
                    RadioButton5.Enabled = True
                    RadioButton6.Enabled = False
                    RadioButton7.Enabled = False
                    ispitaj_boju()
                    PictureBox1.Image = ImageList5.Images(ListView1.FocusedItem.Index)
                    PictureBox2.Image = ImageListV.Images(ListView1.FocusedItem.Index)
                    Dim lv2 As New ListViewItem()
                    ListView2.Items.Clear()
                    lv2 = ListView2.Items.Add("DN 200")
                    lv2 = ListView2.Items.Add("DN 250")
                    lv2 = ListView2.Items.Add("DN 300")
                    lv2 = ListView2.Items.Add("DN 350")
                    lv2 = ListView2.Items.Add("DN 400")
                    lv2 = ListView2.Items.Add("DN 450")
                    lv2 = ListView2.Items.Add("DN 500")
                    lv2 = ListView2.Items.Add("DN 600")
                    lv2 = ListView2.Items.Add("DN 700")
                    lv2 = ListView2.Items.Add("DN 800")
                    ListView2.Focus()
                    ListView2.Items.Item(0).Selected = True
                End If
            End If

            ' Button4 block: both picture boxes read ImageListH at the same index, so PictureBox1
            ' and PictureBox2 show the same image. Only rows 0 and 1 are handled, and both get a
            ' two-entry list whose labels use the prefix NO instead of DN.
            If Button4.UseVisualStyleBackColor = False Then
                ' Button4, first row: BROJ_LW1 = 0, and ListView2 holds NO 80 as row 0, the
                ' selected one, and NO 100 as row 1.
                If ListView1.FocusedItem.Index = 0 Then
                    BROJ_LW1 = 0
                    BROJ_LW2 = 0
                    RadioButton3.Enabled = True
                    RadioButton4.Enabled = True
                    RadioButton5.Enabled = True
                    RadioButton6.Enabled = False
                    RadioButton7.Enabled = False
                    ispitaj_boju()
                    ' Both lookups read the same list at the same index, so ImageListH needs only
                    ' two images to cover rows 0 and 1.
                    PictureBox1.Image = ImageListH.Images(ListView1.FocusedItem.Index)
                    PictureBox2.Image = ImageListH.Images(ListView1.FocusedItem.Index)
                    Dim lv3 As New ListViewItem()
                    ListView2.Items.Clear()
                    ' NO labels appear only in this block; every other category adds DN labels.
                    lv3 = ListView2.Items.Add("NO 80")
                    lv3 = ListView2.Items.Add("NO 100")
                    ListView2.Focus()
                    ListView2.Items.Item(0).Selected = True
                End If

                ' Button4, second row: the identical two-label list; only BROJ_LW1 and the image
                ' index change.
                If ListView1.FocusedItem.Index = 1 Then
                    BROJ_LW1 = 1
                    BROJ_LW2 = 0
                    RadioButton3.Enabled = True
                    RadioButton4.Enabled = True
                    RadioButton5.Enabled = True
                    RadioButton6.Enabled = False
                    RadioButton7.Enabled = False
                    ispitaj_boju()
                    PictureBox1.Image = ImageListH.Images(ListView1.FocusedItem.Index)
                    PictureBox2.Image = ImageListH.Images(ListView1.FocusedItem.Index)
                    Dim lv3 As New ListViewItem()
                    ListView2.Items.Clear()
                    lv3 = ListView2.Items.Add("NO 80")
                    lv3 = ListView2.Items.Add("NO 100")
                    ListView2.Focus()
                    ListView2.Items.Item(0).Selected = True
                End If
            End If

            ' Button5 block: images come from ImageList1 and ImageListFP, and twelve rows, 0 to
            ' 11, are handled. It has the widest range of radio-button settings in this handler.
            ' Rows 0 to 6 share one 18-label list, rows 7 and 10 get lists of two-number labels,
            ' and rows 8, 9 and 11 get shorter single-size lists.
            If Button5.UseVisualStyleBackColor = False Then
                ' Button5, first row: 18 labels from DN 80 to DN 1800, so ListView2 indices run
                ' from 0 to 17 and row 17 is DN 1800.
                If ListView1.FocusedItem.Index = 0 Then
                    BROJ_LW1 = 0
                    BROJ_LW2 = 0
                    RadioButton3.Enabled = True
                    RadioButton4.Enabled = True
                    RadioButton5.Enabled = True
                    RadioButton6.Enabled = False
                    RadioButton7.Enabled = False
                    ispitaj_boju()
                    ' ImageList1 and ImageListFP must each cover indices 0 to 11 for every Button5
                    ' row to get its pictures.
                    PictureBox1.Image = ImageList1.Images(ListView1.FocusedItem.Index)
                    PictureBox2.Image = ImageListFP.Images(ListView1.FocusedItem.Index)
                    Dim lv4 As New ListViewItem()
                    ListView2.Items.Clear()
                    lv4 = ListView2.Items.Add("DN 80")
                    lv4 = ListView2.Items.Add("DN 100")
                    lv4 = ListView2.Items.Add("DN 125")
                    lv4 = ListView2.Items.Add("DN 150")
                    lv4 = ListView2.Items.Add("DN 200")
                    lv4 = ListView2.Items.Add("DN 250")
                    lv4 = ListView2.Items.Add("DN 300")
                    lv4 = ListView2.Items.Add("DN 400")
                    lv4 = ListView2.Items.Add("DN 500")
                    lv4 = ListView2.Items.Add("DN 600")
                    lv4 = ListView2.Items.Add("DN 700")
                    lv4 = ListView2.Items.Add("DN 800")
                    lv4 = ListView2.Items.Add("DN 900")
                    lv4 = ListView2.Items.Add("DN 1000")
                    lv4 = ListView2.Items.Add("DN 1200")
                    lv4 = ListView2.Items.Add("DN 1400")
                    lv4 = ListView2.Items.Add("DN 1600")
                    lv4 = ListView2.Items.Add("DN 1800")
                    ListView2.Focus()
                    ListView2.Items.Item(0).Selected = True
                End If

                ' Button5, second row: the same 18-label list as row 0, with images at index 1.
                If ListView1.FocusedItem.Index = 1 Then
                    BROJ_LW1 = 1
                    BROJ_LW2 = 0
                    RadioButton3.Enabled = True
                    RadioButton4.Enabled = True
                    RadioButton5.Enabled = True
                    RadioButton6.Enabled = False
                    RadioButton7.Enabled = False
                    ispitaj_boju()
                    PictureBox1.Image = ImageList1.Images(ListView1.FocusedItem.Index)
                    PictureBox2.Image = ImageListFP.Images(ListView1.FocusedItem.Index)
                    Dim lv4 As New ListViewItem()
                    ListView2.Items.Clear()
                    lv4 = ListView2.Items.Add("DN 80")
                    lv4 = ListView2.Items.Add("DN 100")
                    lv4 = ListView2.Items.Add("DN 125")
                    lv4 = ListView2.Items.Add("DN 150")
                    lv4 = ListView2.Items.Add("DN 200")
                    lv4 = ListView2.Items.Add("DN 250")
                    lv4 = ListView2.Items.Add("DN 300")
                    lv4 = ListView2.Items.Add("DN 400")
                    lv4 = ListView2.Items.Add("DN 500")
                    lv4 = ListView2.Items.Add("DN 600")
                    lv4 = ListView2.Items.Add("DN 700")
                    lv4 = ListView2.Items.Add("DN 800")
                    lv4 = ListView2.Items.Add("DN 900")
                    lv4 = ListView2.Items.Add("DN 1000")
                    lv4 = ListView2.Items.Add("DN 1200")
                    lv4 = ListView2.Items.Add("DN 1400")
                    lv4 = ListView2.Items.Add("DN 1600")
                    lv4 = ListView2.Items.Add("DN 1800")
                    ListView2.Focus()
                    ListView2.Items.Item(0).Selected = True
                End If

                ' Button5, third row. Clicking it sets BROJ_LW1 = 2 and takes ImageList1(2) and
                ' ImageListFP(2). It leaves DN 80 selected among 18 labels.
                If ListView1.FocusedItem.Index = 2 Then
                    BROJ_LW1 = 2
                    BROJ_LW2 = 0
                    RadioButton3.Enabled = True
                    RadioButton4.Enabled = True
                    RadioButton5.Enabled = True
                    RadioButton6.Enabled = False
                    RadioButton7.Enabled = False
                    ispitaj_boju()
                    PictureBox1.Image = ImageList1.Images(ListView1.FocusedItem.Index)
                    PictureBox2.Image = ImageListFP.Images(ListView1.FocusedItem.Index)
                    Dim lv4 As New ListViewItem()
                    ListView2.Items.Clear()
                    lv4 = ListView2.Items.Add("DN 80")
                    lv4 = ListView2.Items.Add("DN 100")
                    lv4 = ListView2.Items.Add("DN 125")
                    lv4 = ListView2.Items.Add("DN 150")
                    lv4 = ListView2.Items.Add("DN 200")
                    lv4 = ListView2.Items.Add("DN 250")
                    lv4 = ListView2.Items.Add("DN 300")
                    lv4 = ListView2.Items.Add("DN 400")
                    lv4 = ListView2.Items.Add("DN 500")
                    lv4 = ListView2.Items.Add("DN 600")
                    lv4 = ListView2.Items.Add("DN 700")
                    lv4 = ListView2.Items.Add("DN 800")
                    lv4 = ListView2.Items.Add("DN 900")
                    lv4 = ListView2.Items.Add("DN 1000")
                    lv4 = ListView2.Items.Add("DN 1200")
                    lv4 = ListView2.Items.Add("DN 1400")
                    lv4 = ListView2.Items.Add("DN 1600")
                    lv4 = ListView2.Items.Add("DN 1800")
                    ListView2.Focus()
                    ListView2.Items.Item(0).Selected = True
                End If

                ' Button5, fourth row: BROJ_LW1 = 3 and the same 18 labels.
                If ListView1.FocusedItem.Index = 3 Then
                    BROJ_LW1 = 3
                    BROJ_LW2 = 0
                    RadioButton3.Enabled = True
                    RadioButton4.Enabled = True
                    RadioButton5.Enabled = True
                    RadioButton6.Enabled = False
                    RadioButton7.Enabled = False
                    ispitaj_boju()
                    PictureBox1.Image = ImageList1.Images(ListView1.FocusedItem.Index)
                    PictureBox2.Image = ImageListFP.Images(ListView1.FocusedItem.Index)
                    Dim lv4 As New ListViewItem()
                    ListView2.Items.Clear()
                    lv4 = ListView2.Items.Add("DN 80")
                    lv4 = ListView2.Items.Add("DN 100")
                    lv4 = ListView2.Items.Add("DN 125")
                    lv4 = ListView2.Items.Add("DN 150")
                    lv4 = ListView2.Items.Add("DN 200")
                    lv4 = ListView2.Items.Add("DN 250")
                    lv4 = ListView2.Items.Add("DN 300")
                    lv4 = ListView2.Items.Add("DN 400")
                    lv4 = ListView2.Items.Add("DN 500")
                    lv4 = ListView2.Items.Add("DN 600")
                    lv4 = ListView2.Items.Add("DN 700")
                    lv4 = ListView2.Items.Add("DN 800")
                    lv4 = ListView2.Items.Add("DN 900")
                    lv4 = ListView2.Items.Add("DN 1000")
                    lv4 = ListView2.Items.Add("DN 1200")
                    lv4 = ListView2.Items.Add("DN 1400")
                    lv4 = ListView2.Items.Add("DN 1600")
                    lv4 = ListView2.Items.Add("DN 1800")
                    ListView2.Focus()
                    ListView2.Items.Item(0).Selected = True
                End If

                ' Button5, fifth row: BROJ_LW1 = 4 and the same 18 labels.
                If ListView1.FocusedItem.Index = 4 Then
                    BROJ_LW1 = 4
                    BROJ_LW2 = 0
                    RadioButton3.Enabled = True
                    RadioButton4.Enabled = True
                    RadioButton5.Enabled = True
                    RadioButton6.Enabled = False
                    RadioButton7.Enabled = False
                    ispitaj_boju()
                    PictureBox1.Image = ImageList1.Images(ListView1.FocusedItem.Index)
                    PictureBox2.Image = ImageListFP.Images(ListView1.FocusedItem.Index)
                    Dim lv4 As New ListViewItem()
                    ListView2.Items.Clear()
                    lv4 = ListView2.Items.Add("DN 80")
                    lv4 = ListView2.Items.Add("DN 100")
                    lv4 = ListView2.Items.Add("DN 125")
                    lv4 = ListView2.Items.Add("DN 150")
                    lv4 = ListView2.Items.Add("DN 200")
                    lv4 = ListView2.Items.Add("DN 250")
                    lv4 = ListView2.Items.Add("DN 300")
                    lv4 = ListView2.Items.Add("DN 400")
                    lv4 = ListView2.Items.Add("DN 500")
                    lv4 = ListView2.Items.Add("DN 600")
                    lv4 = ListView2.Items.Add("DN 700")
                    lv4 = ListView2.Items.Add("DN 800")
                    lv4 = ListView2.Items.Add("DN 900")
                    lv4 = ListView2.Items.Add("DN 1000")
                    lv4 = ListView2.Items.Add("DN 1200")
                    lv4 = ListView2.Items.Add("DN 1400")
                    lv4 = ListView2.Items.Add("DN 1600")
                    lv4 = ListView2.Items.Add("DN 1800")
                    ListView2.Focus()
                    ListView2.Items.Item(0).Selected = True
                End If

                ' Button5, sixth row: BROJ_LW1 = 5 and the same 18 labels.
                If ListView1.FocusedItem.Index = 5 Then
                    BROJ_LW1 = 5
                    BROJ_LW2 = 0
                    RadioButton3.Enabled = True
                    RadioButton4.Enabled = True
                    RadioButton5.Enabled = True
                    RadioButton6.Enabled = False
                    RadioButton7.Enabled = False
                    ispitaj_boju()
                    PictureBox1.Image = ImageList1.Images(ListView1.FocusedItem.Index)
                    PictureBox2.Image = ImageListFP.Images(ListView1.FocusedItem.Index)
                    Dim lv4 As New ListViewItem()
                    ListView2.Items.Clear()
                    lv4 = ListView2.Items.Add("DN 80")
                    lv4 = ListView2.Items.Add("DN 100")
                    lv4 = ListView2.Items.Add("DN 125")
                    lv4 = ListView2.Items.Add("DN 150")
                    lv4 = ListView2.Items.Add("DN 200")
                    lv4 = ListView2.Items.Add("DN 250")
                    lv4 = ListView2.Items.Add("DN 300")
                    lv4 = ListView2.Items.Add("DN 400")
                    lv4 = ListView2.Items.Add("DN 500")
                    lv4 = ListView2.Items.Add("DN 600")
                    lv4 = ListView2.Items.Add("DN 700")
                    lv4 = ListView2.Items.Add("DN 800")
                    lv4 = ListView2.Items.Add("DN 900")
                    lv4 = ListView2.Items.Add("DN 1000")
                    lv4 = ListView2.Items.Add("DN 1200")
                    lv4 = ListView2.Items.Add("DN 1400")
                    lv4 = ListView2.Items.Add("DN 1600")
                    lv4 = ListView2.Items.Add("DN 1800")
                    ListView2.Focus()
                    ListView2.Items.Item(0).Selected = True
                End If

                ' Button5, seventh row: the last of the seven rows that share the DN 80 to DN 1800
                ' list.
                If ListView1.FocusedItem.Index = 6 Then
                    BROJ_LW1 = 6
                    BROJ_LW2 = 0
                    RadioButton3.Enabled = True
                    RadioButton4.Enabled = True
                    RadioButton5.Enabled = True
                    RadioButton6.Enabled = False
                    RadioButton7.Enabled = False
                    ispitaj_boju()
                    PictureBox1.Image = ImageList1.Images(ListView1.FocusedItem.Index)
                    PictureBox2.Image = ImageListFP.Images(ListView1.FocusedItem.Index)
                    Dim lv4 As New ListViewItem()
                    ListView2.Items.Clear()
                    lv4 = ListView2.Items.Add("DN 80")
                    lv4 = ListView2.Items.Add("DN 100")
                    lv4 = ListView2.Items.Add("DN 125")
                    lv4 = ListView2.Items.Add("DN 150")
                    lv4 = ListView2.Items.Add("DN 200")
                    lv4 = ListView2.Items.Add("DN 250")
                    lv4 = ListView2.Items.Add("DN 300")
                    lv4 = ListView2.Items.Add("DN 400")
                    lv4 = ListView2.Items.Add("DN 500")
                    lv4 = ListView2.Items.Add("DN 600")
                    lv4 = ListView2.Items.Add("DN 700")
                    lv4 = ListView2.Items.Add("DN 800")
                    lv4 = ListView2.Items.Add("DN 900")
                    lv4 = ListView2.Items.Add("DN 1000")
                    lv4 = ListView2.Items.Add("DN 1200")
                    lv4 = ListView2.Items.Add("DN 1400")
                    lv4 = ListView2.Items.Add("DN 1600")
                    lv4 = ListView2.Items.Add("DN 1800")
                    ListView2.Focus()
                    ListView2.Items.Item(0).Selected = True
                End If

                ' Button5, eighth row: the first two-number list, 40 labels of the form DN AxB
                ' with A larger than B. Labels are ordered by A and then by B, from DN 80x50 to DN
                ' 1600x1400.
                If ListView1.FocusedItem.Index = 7 Then
                    BROJ_LW1 = 7
                    BROJ_LW2 = 0
                    RadioButton3.Enabled = True
                    RadioButton4.Enabled = True
                    RadioButton5.Enabled = True
                    RadioButton6.Enabled = False
                    RadioButton7.Enabled = False
                    ispitaj_boju()
                    PictureBox1.Image = ImageList1.Images(ListView1.FocusedItem.Index)
                    PictureBox2.Image = ImageListFP.Images(ListView1.FocusedItem.Index)
                    Dim lv4 As New ListViewItem()
                    ListView2.Items.Clear()
                    ' ListView2 row 0 here is DN 80x50, which becomes the selected row, and row 39
                    ' is DN 1600x1400.
                    lv4 = ListView2.Items.Add("DN 80x50")
                    lv4 = ListView2.Items.Add("DN 80x65")
                    lv4 = ListView2.Items.Add("DN 100x50")
                    lv4 = ListView2.Items.Add("DN 100x65")
                    lv4 = ListView2.Items.Add("DN 100x80")
                    lv4 = ListView2.Items.Add("DN 125x50")
                    lv4 = ListView2.Items.Add("DN 125x80")
                    lv4 = ListView2.Items.Add("DN 125x100")
                    lv4 = ListView2.Items.Add("DN 150x80")
                    lv4 = ListView2.Items.Add("DN 150x100")
                    lv4 = ListView2.Items.Add("DN 150x125")
                    lv4 = ListView2.Items.Add("DN 200x80")
                    lv4 = ListView2.Items.Add("DN 200x100")
                    lv4 = ListView2.Items.Add("DN 200x125")
                    lv4 = ListView2.Items.Add("DN 200x150")
                    lv4 = ListView2.Items.Add("DN 250x125")
                    lv4 = ListView2.Items.Add("DN 250x150")
                    lv4 = ListView2.Items.Add("DN 250x150")
                    lv4 = ListView2.Items.Add("DN 250x200")
                    lv4 = ListView2.Items.Add("DN 300x150")
                    lv4 = ListView2.Items.Add("DN 300x200")
                    lv4 = ListView2.Items.Add("DN 300x250")
                    lv4 = ListView2.Items.Add("DN 400x200")
                    lv4 = ListView2.Items.Add("DN 400x250")
                    lv4 = ListView2.Items.Add("DN 400x300")
                    lv4 = ListView2.Items.Add("DN 500x400")
                    lv4 = ListView2.Items.Add("DN 600x400")
                    lv4 = ListView2.Items.Add("DN 600x500")
                    lv4 = ListView2.Items.Add("DN 700x500")
                    lv4 = ListView2.Items.Add("DN 700x600")
                    lv4 = ListView2.Items.Add("DN 800x600")
                    lv4 = ListView2.Items.Add("DN 800x700")
                    lv4 = ListView2.Items.Add("DN 900x700")
                    lv4 = ListView2.Items.Add("DN 900x800")
                    lv4 = ListView2.Items.Add("DN 1000x800")
                    lv4 = ListView2.Items.Add("DN 1000x900")
                    lv4 = ListView2.Items.Add("DN 1200x1000")
                    lv4 = ListView2.Items.Add("DN 1400x1200")
                    lv4 = ListView2.Items.Add("DN 1600x1200")
                    lv4 = ListView2.Items.Add("DN 1600x1400")
                    ListView2.Focus()
                    ListView2.Items.Item(0).Selected = True
                End If

                ' Button5, ninth row: 15 labels from DN 80 to DN 1200, with RadioButton6 enabled.
                If ListView1.FocusedItem.Index = 8 Then
                    BROJ_LW1 = 8
                    BROJ_LW2 = 0
                    RadioButton3.Enabled = True
                    RadioButton4.Enabled = True
                    RadioButton5.Enabled = True
                    RadioButton6.Enabled = True
                    RadioButton7.Enabled = False
                    ispitaj_boju()
                    PictureBox1.Image = ImageList1.Images(ListView1.FocusedItem.Index)
                    PictureBox2.Image = ImageListFP.Images(ListView1.FocusedItem.Index)
                    Dim lv4 As New ListViewItem()
                    ListView2.Items.Clear()
                    lv4 = ListView2.Items.Add("DN 80")
                    lv4 = ListView2.Items.Add("DN 100")
                    lv4 = ListView2.Items.Add("DN 125")
                    lv4 = ListView2.Items.Add("DN 150")
                    lv4 = ListView2.Items.Add("DN 200")
                    lv4 = ListView2.Items.Add("DN 250")
                    lv4 = ListView2.Items.Add("DN 300")
                    lv4 = ListView2.Items.Add("DN 400")
                    lv4 = ListView2.Items.Add("DN 500")
                    lv4 = ListView2.Items.Add("DN 600")
                    lv4 = ListView2.Items.Add("DN 700")
                    lv4 = ListView2.Items.Add("DN 800")
                    lv4 = ListView2.Items.Add("DN 900")
                    lv4 = ListView2.Items.Add("DN 1000")
                    lv4 = ListView2.Items.Add("DN 1200")
                    ListView2.Focus()
                    ListView2.Items.Item(0).Selected = True
                End If

                ' Button5, tenth row: the same 15 labels as row 8, but RadioButton6 goes back to
                ' disabled.
                If ListView1.FocusedItem.Index = 9 Then
                    BROJ_LW1 = 9
                    BROJ_LW2 = 0
                    RadioButton3.Enabled = True
                    RadioButton4.Enabled = True
                    RadioButton5.Enabled = True
                    RadioButton6.Enabled = False
                    RadioButton7.Enabled = False
                    ispitaj_boju()
                    PictureBox1.Image = ImageList1.Images(ListView1.FocusedItem.Index)
                    PictureBox2.Image = ImageListFP.Images(ListView1.FocusedItem.Index)
                    Dim lv4 As New ListViewItem()
                    ListView2.Items.Clear()
                    lv4 = ListView2.Items.Add("DN 80")
                    lv4 = ListView2.Items.Add("DN 100")
                    lv4 = ListView2.Items.Add("DN 125")
                    lv4 = ListView2.Items.Add("DN 150")
                    lv4 = ListView2.Items.Add("DN 200")
                    lv4 = ListView2.Items.Add("DN 250")
                    lv4 = ListView2.Items.Add("DN 300")
                    lv4 = ListView2.Items.Add("DN 400")
                    lv4 = ListView2.Items.Add("DN 500")
                    lv4 = ListView2.Items.Add("DN 600")
                    lv4 = ListView2.Items.Add("DN 700")
                    lv4 = ListView2.Items.Add("DN 800")
                    lv4 = ListView2.Items.Add("DN 900")
                    lv4 = ListView2.Items.Add("DN 1000")
                    lv4 = ListView2.Items.Add("DN 1200")
                    ListView2.Focus()
                    ListView2.Items.Item(0).Selected = True
                End If

                ' Button5, eleventh row: RadioButton6 is enabled and ListView2 gets a 38-label
                ' two-number list from DN 80x50 to DN 1600x1400. Compared with row 7, it lacks DN
                ' 80x65 and DN 100x65 and is otherwise the same sequence.
                If ListView1.FocusedItem.Index = 10 Then
                    BROJ_LW1 = 10
                    BROJ_LW2 = 0
                    RadioButton3.Enabled = True
                    RadioButton4.Enabled = True
                    RadioButton5.Enabled = True
                    RadioButton6.Enabled = True
                    RadioButton7.Enabled = False
                    ispitaj_boju()
                    PictureBox1.Image = ImageList1.Images(ListView1.FocusedItem.Index)
                    PictureBox2.Image = ImageListFP.Images(ListView1.FocusedItem.Index)
                    Dim lv4 As New ListViewItem()
                    ListView2.Items.Clear()
                    lv4 = ListView2.Items.Add("DN 80x50")
                    lv4 = ListView2.Items.Add("DN 100x50")
                    lv4 = ListView2.Items.Add("DN 100x80")
                    lv4 = ListView2.Items.Add("DN 125x50")
                    lv4 = ListView2.Items.Add("DN 125x80")
                    lv4 = ListView2.Items.Add("DN 125x100")
                    lv4 = ListView2.Items.Add("DN 150x80")
                    lv4 = ListView2.Items.Add("DN 150x100")
                    lv4 = ListView2.Items.Add("DN 150x125")
                    lv4 = ListView2.Items.Add("DN 200x80")
                    lv4 = ListView2.Items.Add("DN 200x100")
                    lv4 = ListView2.Items.Add("DN 200x125")
                    lv4 = ListView2.Items.Add("DN 200x150")
                    lv4 = ListView2.Items.Add("DN 250x125")
                    lv4 = ListView2.Items.Add("DN 250x150")
                    lv4 = ListView2.Items.Add("DN 250x150")
                    lv4 = ListView2.Items.Add("DN 250x200")
                    lv4 = ListView2.Items.Add("DN 300x150")
                    lv4 = ListView2.Items.Add("DN 300x200")
                    lv4 = ListView2.Items.Add("DN 300x250")
                    lv4 = ListView2.Items.Add("DN 400x200")
                    lv4 = ListView2.Items.Add("DN 400x250")
                    lv4 = ListView2.Items.Add("DN 400x300")
                    lv4 = ListView2.Items.Add("DN 500x400")
                    lv4 = ListView2.Items.Add("DN 600x400")
                    lv4 = ListView2.Items.Add("DN 600x500")
                    lv4 = ListView2.Items.Add("DN 700x500")
                    lv4 = ListView2.Items.Add("DN 700x600")
                    lv4 = ListView2.Items.Add("DN 800x600")
                    lv4 = ListView2.Items.Add("DN 800x700")
                    lv4 = ListView2.Items.Add("DN 900x700")
                    lv4 = ListView2.Items.Add("DN 900x800")
                    lv4 = ListView2.Items.Add("DN 1000x800")
                    lv4 = ListView2.Items.Add("DN 1000x900")
                    lv4 = ListView2.Items.Add("DN 1200x1000")
                    lv4 = ListView2.Items.Add("DN 1400x1200")
                    lv4 = ListView2.Items.Add("DN 1600x1200")
                    lv4 = ListView2.Items.Add("DN 1600x1400")
                    ListView2.Focus()
                    ListView2.Items.Item(0).Selected = True
                End If

                ' Button5, twelfth and last handled row: the only pair in the handler that enables
                ' all of RadioButton3 to RadioButton7. Its list is the shortest for Button5, seven
                ' labels from DN 80 to DN 300.
                If ListView1.FocusedItem.Index = 11 Then
                    BROJ_LW1 = 11
                    BROJ_LW2 = 0
                    RadioButton3.Enabled = True
                    RadioButton4.Enabled = True
                    RadioButton5.Enabled = True
                    RadioButton6.Enabled = True
                    ' RadioButton7 is set to True nowhere else in this handler, so any other click
                    ' that reaches a branch disables it again.
                    RadioButton7.Enabled = True
                    ispitaj_boju()
                    PictureBox1.Image = ImageList1.Images(ListView1.FocusedItem.Index)
                    PictureBox2.Image = ImageListFP.Images(ListView1.FocusedItem.Index)
                    Dim lv4 As New ListViewItem()
                    ListView2.Items.Clear()
                    lv4 = ListView2.Items.Add("DN 80")
                    lv4 = ListView2.Items.Add("DN 100")
                    lv4 = ListView2.Items.Add("DN 125")
                    lv4 = ListView2.Items.Add("DN 150")
                    lv4 = ListView2.Items.Add("DN 200")
                    lv4 = ListView2.Items.Add("DN 250")
                    lv4 = ListView2.Items.Add("DN 300")
                    ListView2.Focus()
                    ListView2.Items.Item(0).Selected = True
                End If
            End If

            ' Button6 block: images come from ImageList4 and ImageListFK, and thirteen rows, 0 to
            ' 12, are handled, the most of any category. Its lists range from 9 labels on row 0 to
            ' 106 labels on row 3.
            If Button6.UseVisualStyleBackColor = False Then
                ' Button6, first row: 9 labels from DN 80 to DN 500.
                If ListView1.FocusedItem.Index = 0 Then
                    BROJ_LW1 = 0
                    BROJ_LW2 = 0
                    RadioButton3.Enabled = True
                    RadioButton4.Enabled = True
                    RadioButton5.Enabled = True
                    RadioButton6.Enabled = False
                    RadioButton7.Enabled = False
                    ispitaj_boju()
                    ' ImageList4 and ImageListFK need at least 13 images each for every Button6
                    ' row to get its pictures.
                    PictureBox1.Image = ImageList4.Images(ListView1.FocusedItem.Index)
                    PictureBox2.Image = ImageListFK.Images(ListView1.FocusedItem.Index)
                    Dim lv5 As New ListViewItem()
                    ' Clearing matters most in this block: without it, row 3's list would grow by
                    ' another 106 entries on every click.
                    ListView2.Items.Clear()
                    lv5 = ListView2.Items.Add("DN 80")
                    lv5 = ListView2.Items.Add("DN 100")
                    lv5 = ListView2.Items.Add("DN 125")
                    lv5 = ListView2.Items.Add("DN 150")
                    lv5 = ListView2.Items.Add("DN 200")
                    lv5 = ListView2.Items.Add("DN 250")
                    lv5 = ListView2.Items.Add("DN 300")
                    lv5 = ListView2.Items.Add("DN 400")
                    lv5 = ListView2.Items.Add("DN 500")
                    ListView2.Focus()
                    ListView2.Items.Item(0).Selected = True
                End If

                ' Button6, second row: 18 labels from DN 80 to DN 1800, the same list as Button5
                ' rows 0 to 6.
                If ListView1.FocusedItem.Index = 1 Then
                    BROJ_LW1 = 1
                    BROJ_LW2 = 0
                    RadioButton3.Enabled = True
                    RadioButton4.Enabled = True
                    RadioButton5.Enabled = True
                    RadioButton6.Enabled = False
                    RadioButton7.Enabled = False
                    ispitaj_boju()
                    PictureBox1.Image = ImageList4.Images(ListView1.FocusedItem.Index)
                    PictureBox2.Image = ImageListFK.Images(ListView1.FocusedItem.Index)
                    Dim lv5 As New ListViewItem()
                    ListView2.Items.Clear()
                    lv5 = ListView2.Items.Add("DN 80")
                    lv5 = ListView2.Items.Add("DN 100")
                    lv5 = ListView2.Items.Add("DN 125")
                    lv5 = ListView2.Items.Add("DN 150")
                    lv5 = ListView2.Items.Add("DN 200")
                    lv5 = ListView2.Items.Add("DN 250")
                    lv5 = ListView2.Items.Add("DN 300")
                    lv5 = ListView2.Items.Add("DN 400")
                    lv5 = ListView2.Items.Add("DN 500")
                    lv5 = ListView2.Items.Add("DN 600")
                    lv5 = ListView2.Items.Add("DN 700")
                    lv5 = ListView2.Items.Add("DN 800")
                    lv5 = ListView2.Items.Add("DN 900")
                    lv5 = ListView2.Items.Add("DN 1000")
                    lv5 = ListView2.Items.Add("DN 1200")
                    lv5 = ListView2.Items.Add("DN 1400")
                    lv5 = ListView2.Items.Add("DN 1600")
                    lv5 = ListView2.Items.Add("DN 1800")
                    ListView2.Focus()
                    ListView2.Items.Item(0).Selected = True
                End If

                ' Button6, third row: the same 18 labels as row 1, with images at index 2.
                If ListView1.FocusedItem.Index = 2 Then
                    BROJ_LW1 = 2
                    BROJ_LW2 = 0
                    RadioButton3.Enabled = True
                    RadioButton4.Enabled = True
                    RadioButton5.Enabled = True
                    RadioButton6.Enabled = False
                    RadioButton7.Enabled = False
                    ispitaj_boju()
                    PictureBox1.Image = ImageList4.Images(ListView1.FocusedItem.Index)
                    PictureBox2.Image = ImageListFK.Images(ListView1.FocusedItem.Index)
                    Dim lv5 As New ListViewItem()
                    ListView2.Items.Clear()
                    lv5 = ListView2.Items.Add("DN 80")
                    lv5 = ListView2.Items.Add("DN 100")
                    lv5 = ListView2.Items.Add("DN 125")
                    lv5 = ListView2.Items.Add("DN 150")
                    lv5 = ListView2.Items.Add("DN 200")
                    lv5 = ListView2.Items.Add("DN 250")
                    lv5 = ListView2.Items.Add("DN 300")
                    lv5 = ListView2.Items.Add("DN 400")
                    lv5 = ListView2.Items.Add("DN 500")
                    lv5 = ListView2.Items.Add("DN 600")
                    lv5 = ListView2.Items.Add("DN 700")
                    lv5 = ListView2.Items.Add("DN 800")
                    lv5 = ListView2.Items.Add("DN 900")
                    lv5 = ListView2.Items.Add("DN 1000")
                    lv5 = ListView2.Items.Add("DN 1200")
                    lv5 = ListView2.Items.Add("DN 1400")
                    lv5 = ListView2.Items.Add("DN 1600")
                    lv5 = ListView2.Items.Add("DN 1800")
                    ListView2.Focus()
                    ListView2.Items.Item(0).Selected = True
                End If

                ' Button6, fourth row: RadioButton6 is enabled and ListView2 gets the largest list
                ' in the handler, 106 two-number labels from DN 80x40 to DN 1600x1600. Here the
                ' second number can equal the first, as in DN 80x80, which never happens in the
                ' Button5 two-number lists.
                If ListView1.FocusedItem.Index = 3 Then
                    BROJ_LW1 = 3
                    BROJ_LW2 = 0
                    RadioButton3.Enabled = True
                    RadioButton4.Enabled = True
                    RadioButton5.Enabled = True
                    RadioButton6.Enabled = True
                    RadioButton7.Enabled = False
                    ispitaj_boju()
                    PictureBox1.Image = ImageList4.Images(ListView1.FocusedItem.Index)
                    PictureBox2.Image = ImageListFK.Images(ListView1.FocusedItem.Index)
                    Dim lv5 As New ListViewItem()
                    ListView2.Items.Clear()
                    ' Labels are grouped by the first number in ascending order, and within each
                    ' group the second number ascends. Every group ends on the pair whose two
                    ' numbers are equal; the DN 80 group, for example, is DN 80x40, DN 80x50, DN
                    ' 80x80.
                    lv5 = ListView2.Items.Add("DN 80x40")
                    lv5 = ListView2.Items.Add("DN 80x50")
                    lv5 = ListView2.Items.Add("DN 80x80")
                    lv5 = ListView2.Items.Add("DN 100x40")
                    lv5 = ListView2.Items.Add("DN 100x50")
                    lv5 = ListView2.Items.Add("DN 100x80")
                    lv5 = ListView2.Items.Add("DN 100x100")
                    lv5 = ListView2.Items.Add("DN 125x40")
                    lv5 = ListView2.Items.Add("DN 125x50")
                    lv5 = ListView2.Items.Add("DN 125x80")
                    lv5 = ListView2.Items.Add("DN 125x100")
                    lv5 = ListView2.Items.Add("DN 125x125")
                    lv5 = ListView2.Items.Add("DN 150x40")
                    lv5 = ListView2.Items.Add("DN 150x80")
                    lv5 = ListView2.Items.Add("DN 150x100")
                    lv5 = ListView2.Items.Add("DN 150x150")
                    lv5 = ListView2.Items.Add("DN 200x40")

                    lv5 = ListView2.Items.Add("DN 200x50")
                    lv5 = ListView2.Items.Add("DN 200x80")
                    lv5 = ListView2.Items.Add("DN 200x100")
                    lv5 = ListView2.Items.Add("DN 200x150")
                    lv5 = ListView2.Items.Add("DN 200x200")
                    lv5 = ListView2.Items.Add("DN 250x80")
                    lv5 = ListView2.Items.Add("DN 250x100")
                    lv5 = ListView2.Items.Add("DN 250x150")
                    lv5 = ListView2.Items.Add("DN 250x200")
                    lv5 = ListView2.Items.Add("DN 250x250")
                    lv5 = ListView2.Items.Add("DN 300x80")
                    lv5 = ListView2.Items.Add("DN 300x100")
                    lv5 = ListView2.Items.Add("DN 300x150")
                    lv5 = ListView2.Items.Add("DN 300x200")
                    lv5 = ListView2.Items.Add("DN 300x250")
                    lv5 = ListView2.Items.Add("DN 300x300")
                    lv5 = ListView2.Items.Add("DN 400x80")
                    lv5 = ListView2.Items.Add("DN 400x100")
                    lv5 = ListView2.Items.Add("DN 400x150")
                    lv5 = ListView2.Items.Add("DN 400x200")
                    lv5 = ListView2.Items.Add("DN 400x250")
                    lv5 = ListView2.Items.Add("DN 400x300")
                    lv5 = ListView2.Items.Add("DN 400x400")
                    lv5 = ListView2.Items.Add("DN 500x80")
                    lv5 = ListView2.Items.Add("DN 500x100")
                    lv5 = ListView2.Items.Add("DN 500x150")
                    lv5 = ListView2.Items.Add("DN 500x200")
                    lv5 = ListView2.Items.Add("DN 500x250")
                    lv5 = ListView2.Items.Add("DN 500x300")
                    lv5 = ListView2.Items.Add("DN 500x400")
                    lv5 = ListView2.Items.Add("DN 500x500")
                    lv5 = ListView2.Items.Add("DN 600x80")
                    lv5 = ListView2.Items.Add("DN 600x100")
                    lv5 = ListView2.Items.Add("DN 600x150")
                    lv5 = ListView2.Items.Add("DN 600x200")
                    lv5 = ListView2.Items.Add("DN 600x300")
                    lv5 = ListView2.Items.Add("DN 600x400")
                    lv5 = ListView2.Items.Add("DN 600x500")
                    lv5 = ListView2.Items.Add("DN 600x600")
                    lv5 = ListView2.Items.Add("DN 700x100")
                    lv5 = ListView2.Items.Add("DN 700x150")
                    lv5 = ListView2.Items.Add("DN 700x200")
                    lv5 = ListView2.Items.Add("DN 700x250")
                    lv5 = ListView2.Items.Add("DN 700x300")
                    lv5 = ListView2.Items.Add("DN 700x400")
                    lv5 = ListView2.Items.Add("DN 700x500")
                    lv5 = ListView2.Items.Add("DN 700x600")
                    lv5 = ListView2.Items.Add("DN 700x700")
                    lv5 = ListView2.Items.Add("DN 800x100")
                    lv5 = ListView2.Items.Add("DN 800x150")
                    lv5 = ListView2.Items.Add("DN 800x200")
                    lv5 = ListView2.Items.Add("DN 800x250")
                    lv5 = ListView2.Items.Add("DN 800x300")
                    lv5 = ListView2.Items.Add("DN 800x400")
                    lv5 = ListView2.Items.Add("DN 800x500")
                    lv5 = ListView2.Items.Add("DN 800x600")
                    lv5 = ListView2.Items.Add("DN 800x800")
                    lv5 = ListView2.Items.Add("DN 900x100")
                    lv5 = ListView2.Items.Add("DN 900x150")
                    lv5 = ListView2.Items.Add("DN 900x200")
                    lv5 = ListView2.Items.Add("DN 900x250")
                    lv5 = ListView2.Items.Add("DN 900x300")
                    lv5 = ListView2.Items.Add("DN 900x400")
                    lv5 = ListView2.Items.Add("DN 900x500")
                    lv5 = ListView2.Items.Add("DN 900x600")
                    lv5 = ListView2.Items.Add("DN 900x900")
                    lv5 = ListView2.Items.Add("DN 1000x150")
                    lv5 = ListView2.Items.Add("DN 1000x200")
                    lv5 = ListView2.Items.Add("DN 1000x250")
                    lv5 = ListView2.Items.Add("DN 1000x300")
                    lv5 = ListView2.Items.Add("DN 1000x400")
                    lv5 = ListView2.Items.Add("DN 1000x600")
                    lv5 = ListView2.Items.Add("DN 1000x800")
                    lv5 = ListView2.Items.Add("DN 1000x1000")
                    lv5 = ListView2.Items.Add("DN 1200x200")
                    lv5 = ListView2.Items.Add("DN 1200x250")
                    lv5 = ListView2.Items.Add("DN 1200x300")
                    lv5 = ListView2.Items.Add("DN 1200x400")
                    lv5 = ListView2.Items.Add("DN 1200x600")
                    lv5 = ListView2.Items.Add("DN 1200x1000")
                    lv5 = ListView2.Items.Add("DN 1200x1200")
                    lv5 = ListView2.Items.Add("DN 1400x400")

                    lv5 = ListView2.Items.Add("DN 1400x600")
                    lv5 = ListView2.Items.Add("DN 1400x1400")
                    lv5 = ListView2.Items.Add("DN 1600x300")
                    lv5 = ListView2.Items.Add("DN 1600x400")
                    lv5 = ListView2.Items.Add("DN 1600x600")
                    lv5 = ListView2.Items.Add("DN 1600x1000")
                    lv5 = ListView2.Items.Add("DN 1600x1600")
                    ' With 106 rows, ListView2 indices run from 0 to 105, and row 0, DN 80x40, is
                    ' the one selected.
                    ListView2.Focus()
                    ListView2.Items.Item(0).Selected = True
                End If

                ' Button6, fifth row: RadioButton6 is also enabled, with 27 two-number labels from
                ' DN 80x80 to DN 400x400.
                If ListView1.FocusedItem.Index = 4 Then
                    BROJ_LW1 = 4
                    BROJ_LW2 = 0
                    RadioButton3.Enabled = True
                    RadioButton4.Enabled = True
                    RadioButton5.Enabled = True
                    RadioButton6.Enabled = True
                    RadioButton7.Enabled = False
                    ispitaj_boju()
                    PictureBox1.Image = ImageList4.Images(ListView1.FocusedItem.Index)
                    PictureBox2.Image = ImageListFK.Images(ListView1.FocusedItem.Index)
                    Dim lv5 As New ListViewItem()
                    ListView2.Items.Clear()
                    ' Each group again ends on its equal pair. The DN 125 group holds only DN
                    ' 125x125, and the list ends with the DN 400 group, closing on DN 400x400.
                    lv5 = ListView2.Items.Add("DN 80x80")
                    lv5 = ListView2.Items.Add("DN 100x80")
                    lv5 = ListView2.Items.Add("DN 100x100")
                    lv5 = ListView2.Items.Add("DN 125x125")
                    lv5 = ListView2.Items.Add("DN 150x80")
                    lv5 = ListView2.Items.Add("DN 150x100")
                    lv5 = ListView2.Items.Add("DN 150x125")
                    lv5 = ListView2.Items.Add("DN 150x150")
                    lv5 = ListView2.Items.Add("DN 200x80")
                    lv5 = ListView2.Items.Add("DN 200x100")
                    lv5 = ListView2.Items.Add("DN 200x125")
                    lv5 = ListView2.Items.Add("DN 200x150")
                    lv5 = ListView2.Items.Add("DN 200x200")
                    lv5 = ListView2.Items.Add("DN 250x80")
                    lv5 = ListView2.Items.Add("DN 250x100")
                    lv5 = ListView2.Items.Add("DN 250x150")
                    lv5 = ListView2.Items.Add("DN 250x200")
                    lv5 = ListView2.Items.Add("DN 250x250")
                    lv5 = ListView2.Items.Add("DN 300x80")
                    lv5 = ListView2.Items.Add("DN 300x100")
                    lv5 = ListView2.Items.Add("DN 300x150")
                    lv5 = ListView2.Items.Add("DN 300x200")
                    lv5 = ListView2.Items.Add("DN 300x300")
                    lv5 = ListView2.Items.Add("DN 400x150")
                    lv5 = ListView2.Items.Add("DN 400x200")
                    lv5 = ListView2.Items.Add("DN 400x300")
                    lv5 = ListView2.Items.Add("DN 400x400")
                    ListView2.Focus()
                    ListView2.Items.Item(0).Selected = True
                End If

                ' Button6, sixth row: back to the 18-label list from DN 80 to DN 1800, with
                ' RadioButton6 disabled. Rows 5 to 9 all share this setup and differ only in
                ' BROJ_LW1 and the image index.
                If ListView1.FocusedItem.Index = 5 Then
                    BROJ_LW1 = 5
                    BROJ_LW2 = 0
                    RadioButton3.Enabled = True
                    RadioButton4.Enabled = True
                    RadioButton5.Enabled = True
                    RadioButton6.Enabled = False
                    RadioButton7.Enabled = False
                    ispitaj_boju()
                    PictureBox1.Image = ImageList4.Images(ListView1.FocusedItem.Index)
                    PictureBox2.Image = ImageListFK.Images(ListView1.FocusedItem.Index)
                    Dim lv5 As New ListViewItem()
                    ListView2.Items.Clear()
                    lv5 = ListView2.Items.Add("DN 80")
                    lv5 = ListView2.Items.Add("DN 100")
                    lv5 = ListView2.Items.Add("DN 125")
                    lv5 = ListView2.Items.Add("DN 150")
                    lv5 = ListView2.Items.Add("DN 200")
                    lv5 = ListView2.Items.Add("DN 250")
                    lv5 = ListView2.Items.Add("DN 300")
                    lv5 = ListView2.Items.Add("DN 400")
                    lv5 = ListView2.Items.Add("DN 500")
                    lv5 = ListView2.Items.Add("DN 600")
                    lv5 = ListView2.Items.Add("DN 700")
                    lv5 = ListView2.Items.Add("DN 800")
                    lv5 = ListView2.Items.Add("DN 900")
                    lv5 = ListView2.Items.Add("DN 1000")
                    lv5 = ListView2.Items.Add("DN 1200")
                    lv5 = ListView2.Items.Add("DN 1400")
                    lv5 = ListView2.Items.Add("DN 1600")
                    lv5 = ListView2.Items.Add("DN 1800")
                    ListView2.Focus()
                    ListView2.Items.Item(0).Selected = True
                End If

                ' Button6, seventh row: BROJ_LW1 = 6 and the shared 18-label list.
                If ListView1.FocusedItem.Index = 6 Then
                    BROJ_LW1 = 6
                    BROJ_LW2 = 0
                    RadioButton3.Enabled = True
                    RadioButton4.Enabled = True
                    RadioButton5.Enabled = True
                    RadioButton6.Enabled = False
                    RadioButton7.Enabled = False
                    ispitaj_boju()
                    PictureBox1.Image = ImageList4.Images(ListView1.FocusedItem.Index)
                    PictureBox2.Image = ImageListFK.Images(ListView1.FocusedItem.Index)
                    Dim lv5 As New ListViewItem()
                    ListView2.Items.Clear()
                    lv5 = ListView2.Items.Add("DN 80")
                    lv5 = ListView2.Items.Add("DN 100")
                    lv5 = ListView2.Items.Add("DN 125")
                    lv5 = ListView2.Items.Add("DN 150")
                    lv5 = ListView2.Items.Add("DN 200")
                    lv5 = ListView2.Items.Add("DN 250")
                    lv5 = ListView2.Items.Add("DN 300")
                    lv5 = ListView2.Items.Add("DN 400")
                    lv5 = ListView2.Items.Add("DN 500")
                    lv5 = ListView2.Items.Add("DN 600")
                    lv5 = ListView2.Items.Add("DN 700")
                    lv5 = ListView2.Items.Add("DN 800")
                    lv5 = ListView2.Items.Add("DN 900")
                    lv5 = ListView2.Items.Add("DN 1000")
                    lv5 = ListView2.Items.Add("DN 1200")
                    lv5 = ListView2.Items.Add("DN 1400")
                    lv5 = ListView2.Items.Add("DN 1600")
                    lv5 = ListView2.Items.Add("DN 1800")
                    ListView2.Focus()
                    ListView2.Items.Item(0).Selected = True
                End If

                ' Button6, eighth row: BROJ_LW1 = 7 and the shared 18-label list.
                If ListView1.FocusedItem.Index = 7 Then
                    BROJ_LW1 = 7
                    BROJ_LW2 = 0
                    RadioButton3.Enabled = True
                    RadioButton4.Enabled = True
                    RadioButton5.Enabled = True
                    RadioButton6.Enabled = False
                    RadioButton7.Enabled = False
                    ispitaj_boju()
                    PictureBox1.Image = ImageList4.Images(ListView1.FocusedItem.Index)
                    PictureBox2.Image = ImageListFK.Images(ListView1.FocusedItem.Index)
                    Dim lv5 As New ListViewItem()
                    ListView2.Items.Clear()
                    lv5 = ListView2.Items.Add("DN 80")
                    lv5 = ListView2.Items.Add("DN 100")
                    lv5 = ListView2.Items.Add("DN 125")
                    lv5 = ListView2.Items.Add("DN 150")
                    lv5 = ListView2.Items.Add("DN 200")
                    lv5 = ListView2.Items.Add("DN 250")
                    lv5 = ListView2.Items.Add("DN 300")
                    lv5 = ListView2.Items.Add("DN 400")
                    lv5 = ListView2.Items.Add("DN 500")
                    lv5 = ListView2.Items.Add("DN 600")
                    lv5 = ListView2.Items.Add("DN 700")
                    lv5 = ListView2.Items.Add("DN 800")
                    lv5 = ListView2.Items.Add("DN 900")
                    lv5 = ListView2.Items.Add("DN 1000")
                    lv5 = ListView2.Items.Add("DN 1200")
                    lv5 = ListView2.Items.Add("DN 1400")
                    lv5 = ListView2.Items.Add("DN 1600")
                    lv5 = ListView2.Items.Add("DN 1800")
                    ListView2.Focus()
                    ListView2.Items.Item(0).Selected = True
                End If

                ' Button6, ninth row: BROJ_LW1 = 8 and the shared 18-label list.
                If ListView1.FocusedItem.Index = 8 Then
                    BROJ_LW1 = 8
                    BROJ_LW2 = 0
                    RadioButton3.Enabled = True
                    RadioButton4.Enabled = True
                    RadioButton5.Enabled = True
                    RadioButton6.Enabled = False
                    RadioButton7.Enabled = False
                    ispitaj_boju()
                    PictureBox1.Image = ImageList4.Images(ListView1.FocusedItem.Index)
                    PictureBox2.Image = ImageListFK.Images(ListView1.FocusedItem.Index)
                    Dim lv5 As New ListViewItem()
                    ListView2.Items.Clear()
                    lv5 = ListView2.Items.Add("DN 80")
                    lv5 = ListView2.Items.Add("DN 100")
                    lv5 = ListView2.Items.Add("DN 125")
                    lv5 = ListView2.Items.Add("DN 150")
                    lv5 = ListView2.Items.Add("DN 200")
                    lv5 = ListView2.Items.Add("DN 250")
                    lv5 = ListView2.Items.Add("DN 300")
                    lv5 = ListView2.Items.Add("DN 400")
                    lv5 = ListView2.Items.Add("DN 500")
                    lv5 = ListView2.Items.Add("DN 600")
                    lv5 = ListView2.Items.Add("DN 700")
                    lv5 = ListView2.Items.Add("DN 800")
                    lv5 = ListView2.Items.Add("DN 900")
                    lv5 = ListView2.Items.Add("DN 1000")
                    lv5 = ListView2.Items.Add("DN 1200")
                    lv5 = ListView2.Items.Add("DN 1400")
                    lv5 = ListView2.Items.Add("DN 1600")
                    lv5 = ListView2.Items.Add("DN 1800")
                    ListView2.Focus()
                    ListView2.Items.Item(0).Selected = True
                End If

                ' Button6, tenth row: the last of rows 5 to 9 with the DN 80 to DN 1800 list.
                If ListView1.FocusedItem.Index = 9 Then
                    BROJ_LW1 = 9
                    BROJ_LW2 = 0
                    RadioButton3.Enabled = True
                    RadioButton4.Enabled = True
                    RadioButton5.Enabled = True
                    RadioButton6.Enabled = False
                    RadioButton7.Enabled = False
                    ispitaj_boju()
                    PictureBox1.Image = ImageList4.Images(ListView1.FocusedItem.Index)
                    PictureBox2.Image = ImageListFK.Images(ListView1.FocusedItem.Index)
                    Dim lv5 As New ListViewItem()
                    ListView2.Items.Clear()
                    lv5 = ListView2.Items.Add("DN 80")
                    lv5 = ListView2.Items.Add("DN 100")
                    lv5 = ListView2.Items.Add("DN 125")
                    lv5 = ListView2.Items.Add("DN 150")
                    lv5 = ListView2.Items.Add("DN 200")
                    lv5 = ListView2.Items.Add("DN 250")
                    lv5 = ListView2.Items.Add("DN 300")
                    lv5 = ListView2.Items.Add("DN 400")
                    lv5 = ListView2.Items.Add("DN 500")
                    lv5 = ListView2.Items.Add("DN 600")
                    lv5 = ListView2.Items.Add("DN 700")
                    lv5 = ListView2.Items.Add("DN 800")
                    lv5 = ListView2.Items.Add("DN 900")
                    lv5 = ListView2.Items.Add("DN 1000")
                    lv5 = ListView2.Items.Add("DN 1200")
                    lv5 = ListView2.Items.Add("DN 1400")
                    lv5 = ListView2.Items.Add("DN 1600")
                    lv5 = ListView2.Items.Add("DN 1800")
                    ListView2.Focus()
                    ListView2.Items.Item(0).Selected = True
                End If

                ' Button6, eleventh row: 17 two-number labels beginning at DN 400x250, so no label
                ' here has a first number below 400. Its last label, DN 1800x1600, appears in no
                ' other list of this handler.
                If ListView1.FocusedItem.Index = 10 Then
                    BROJ_LW1 = 10
                    BROJ_LW2 = 0
                    RadioButton3.Enabled = True
                    RadioButton4.Enabled = True
                    RadioButton5.Enabled = True
                    RadioButton6.Enabled = False
                    RadioButton7.Enabled = False
                    ispitaj_boju()
                    PictureBox1.Image = ImageList4.Images(ListView1.FocusedItem.Index)
                    PictureBox2.Image = ImageListFK.Images(ListView1.FocusedItem.Index)
                    Dim lv5 As New ListViewItem()
                    ListView2.Items.Clear()
                    ' In this list each label's first number is larger than its second, and the
                    ' first numbers never decrease from one label to the next.
                    lv5 = ListView2.Items.Add("DN 400x250")
                    lv5 = ListView2.Items.Add("DN 400x300")
                    lv5 = ListView2.Items.Add("DN 500x400")
                    lv5 = ListView2.Items.Add("DN 600x400")
                    lv5 = ListView2.Items.Add("DN 600x500")
                    lv5 = ListView2.Items.Add("DN 700x500")
                    lv5 = ListView2.Items.Add("DN 700x600")
                    lv5 = ListView2.Items.Add("DN 800x600")
                    lv5 = ListView2.Items.Add("DN 800x700")
                    lv5 = ListView2.Items.Add("DN 900x700")
                    lv5 = ListView2.Items.Add("DN 900x800")
                    lv5 = ListView2.Items.Add("DN 1000x800")
                    lv5 = ListView2.Items.Add("DN 1000x900")
                    lv5 = ListView2.Items.Add("DN 1200x1000")
                    lv5 = ListView2.Items.Add("DN 1400x1200")
                    lv5 = ListView2.Items.Add("DN 1600x1400")
                    lv5 = ListView2.Items.Add("DN 1800x1600")
                    ListView2.Focus()
                    ListView2.Items.Item(0).Selected = True
                End If

                ' Button6, twelfth row: 15 labels from DN 80 to DN 1200, the same list as Button5
                ' rows 8 and 9, but with RadioButton6 disabled.
                If ListView1.FocusedItem.Index = 11 Then
                    BROJ_LW1 = 11
                    BROJ_LW2 = 0
                    RadioButton3.Enabled = True
                    RadioButton4.Enabled = True
                    RadioButton5.Enabled = True
                    RadioButton6.Enabled = False
                    RadioButton7.Enabled = False
                    ispitaj_boju()
                    PictureBox1.Image = ImageList4.Images(ListView1.FocusedItem.Index)
                    PictureBox2.Image = ImageListFK.Images(ListView1.FocusedItem.Index)
                    Dim lv5 As New ListViewItem()
                    ListView2.Items.Clear()
                    lv5 = ListView2.Items.Add("DN 80")
                    lv5 = ListView2.Items.Add("DN 100")
                    lv5 = ListView2.Items.Add("DN 125")
                    lv5 = ListView2.Items.Add("DN 150")
                    lv5 = ListView2.Items.Add("DN 200")
                    lv5 = ListView2.Items.Add("DN 250")
                    lv5 = ListView2.Items.Add("DN 300")
                    lv5 = ListView2.Items.Add("DN 400")
                    lv5 = ListView2.Items.Add("DN 500")
                    lv5 = ListView2.Items.Add("DN 600")
                    lv5 = ListView2.Items.Add("DN 700")
                    lv5 = ListView2.Items.Add("DN 800")
                    lv5 = ListView2.Items.Add("DN 900")
                    lv5 = ListView2.Items.Add("DN 1000")
                    lv5 = ListView2.Items.Add("DN 1200")
                    ListView2.Focus()
                    ListView2.Items.Item(0).Selected = True
                End If

                ' Button6, thirteenth row: 17 labels from DN 80 to DN 1600, the only list here
                ' that ends at DN 1600. Rows beyond 12 under Button6 match no branch.
                If ListView1.FocusedItem.Index = 12 Then
                    BROJ_LW1 = 12
                    BROJ_LW2 = 0
                    RadioButton3.Enabled = True
                    RadioButton4.Enabled = True
                    RadioButton5.Enabled = True
                    RadioButton6.Enabled = False
                    RadioButton7.Enabled = False
                    ispitaj_boju()
                    PictureBox1.Image = ImageList4.Images(ListView1.FocusedItem.Index)
                    PictureBox2.Image = ImageListFK.Images(ListView1.FocusedItem.Index)
                    Dim lv5 As New ListViewItem()
                    ListView2.Items.Clear()
                    lv5 = ListView2.Items.Add("DN 80")
                    lv5 = ListView2.Items.Add("DN 100")
                    lv5 = ListView2.Items.Add("DN 125")
                    lv5 = ListView2.Items.Add("DN 150")
                    lv5 = ListView2.Items.Add("DN 200")
                    lv5 = ListView2.Items.Add("DN 250")
                    lv5 = ListView2.Items.Add("DN 300")
                    lv5 = ListView2.Items.Add("DN 400")
                    lv5 = ListView2.Items.Add("DN 500")
                    lv5 = ListView2.Items.Add("DN 600")
                    lv5 = ListView2.Items.Add("DN 700")
                    lv5 = ListView2.Items.Add("DN 800")
                    lv5 = ListView2.Items.Add("DN 900")
                    lv5 = ListView2.Items.Add("DN 1000")
                    lv5 = ListView2.Items.Add("DN 1200")
                    lv5 = ListView2.Items.Add("DN 1400")
                    lv5 = ListView2.Items.Add("DN 1600")
                    ListView2.Focus()
                    ListView2.Items.Item(0).Selected = True
                End If
            End If

            ' rotiraj_boks runs once per click whenever ListView1 has a selected item, whether or
            ' not any category branch matched. It runs after every branch has finished, so it sees
            ' the final BROJ_LW1, radio-button states, pictures and ListView2 contents. If it
            ' throws, Resume Next carries on past the call, so the error is not reported from
            ' here.
            rotiraj_boks()
        End If
    End Sub


End Class
