Partial Public Class Container1
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Double-click handler that switches the panel to the fitting focused in ListView1. The family
    ''' is chosen by which of Button1 to Button6 has UseVisualStyleBackColor set to False. Within
    ''' that family, the focused index picks the image pair, the enabled options and the size list
    ''' put into ListView2. A focused index with no branch in the active family leaves all of that
    ''' as it was, and only rotiraj_boks runs.
    ''' </summary>
    Private Sub ListView1_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListView1.MouseDoubleClick

        ' Every runtime error in this handler continues at the next statement instead of leaving
        ' the handler. For example, if an ImageList has no image at the requested position, that
        ' picture assignment is skipped and the old picture stays, while the size list is still
        ' cleared and refilled.
        On Error Resume Next

        ' With nothing selected in ListView1 the handler does nothing at all, rotiraj_boks
        ' included.
        If ListView1.SelectedItems.Count > 0 Then

            ' The six family blocks are separate If statements, not ElseIf. If more than one
            ' button has UseVisualStyleBackColor set to False, every matching block runs in the
            ' order Button1, Button3, Button2, Button4, Button5, Button6. The last one that runs
            ' decides which pictures, sizes, BROJ values and radio states remain.
            If Button1.UseVisualStyleBackColor = False Then

                ' The branch is chosen by FocusedItem, not by SelectedItems(0). The count check
                ' above only ensures that something is selected.
                If ListView1.FocusedItem.Index = 0 Then
                    ' BROJ_LW1 always equals the ListView1 index of the branch that ran. It is a
                    ' position within the current family, so the same number stands for different
                    ' fittings in different families.
                    BROJ_LW1 = 0
                    ' BROJ_LW2 is reset to 0, the same position that is selected in ListView2 at
                    ' the end of this branch, so both start out in agreement.
                    BROJ_LW2 = 0

                    ' Radio buttons 3 to 5 are enabled for every fitting in every family, and only
                    ' 6 and 7 vary. Both are disabled for this fitting, so a choice made for a
                    ' previous fitting cannot be reached here.
                    RadioButton3.Enabled = True
                    RadioButton4.Enabled = True
                    RadioButton5.Enabled = True
                    ' RadioButton6 is set to False outright rather than left as it was. Some
                    ' fittings turn it on: Button3 fitting 4 and Button5 fittings 8, 10 and 11.
                    ' After one of those, double-clicking this fitting takes the option away
                    ' again. The handler only ever sets Enabled on the radio buttons and never
                    ' sets Checked, so a button that was checked before being disabled keeps its
                    ' Checked value.
                    RadioButton6.Enabled = False
                    ' RadioButton7 is cleared for the same reason. Button5 fitting 11 is the one
                    ' branch in the handler that sets it to True. Without this line the option
                    ' would stay enabled after moving from that fitting to this one, although this
                    ' branch enables only RadioButton3 to RadioButton5.
                    RadioButton7.Enabled = False

                    ' ispitaj_boju is called after the enabled states are set and before the
                    ' pictures and sizes change. Moving it changes which state it runs against.
                    ispitaj_boju()

                    ' Both picture boxes take the image at the same position as the ListView1
                    ' item. ImageList3 and ImageListZ therefore need one image per fitting of this
                    ' family, in ListView1 order, at positions 0 to 4.
                    PictureBox1.Image = ImageList3.Images(ListView1.FocusedItem.Index)
                    ' The two picture assignments are separate statements. Under the handler's
                    ' error mode, a missing entry in ImageListZ leaves only PictureBox2 on its old
                    ' picture, while PictureBox1 still gets its new image from ImageList3. Both
                    ' lines read FocusedItem.Index again instead of a stored copy, so they use the
                    ' same value, 0 here, that chose this branch.
                    PictureBox2.Image = ImageListZ.Images(ListView1.FocusedItem.Index)

                    ' ListItem_6 is declared inside this If block, so every branch has its own
                    ' local of the same name and nothing carries over between branches. It starts
                    ' as a new empty ListViewItem. Each Add below returns the item it created in
                    ' ListView2, and that returned item replaces the reference, so after the last
                    ' Add it points at the DN 500 entry.
                    Dim ListItem_6 As New ListViewItem

                    ' Clearing comes first so the sizes of the previously chosen fitting do not
                    ' stay in front of the new ones and shift every index.
                    ListView2.Items.Clear()

                    ' Thirteen sizes from DN 50 to DN 500. Their order is their ListView2 index:
                    ' DN 50 is 0, DN 100 is 4 and DN 500 is 12.
                    ListItem_6 = ListView2.Items.Add("DN 50")
                    ' Each Add appends at the end of ListView2, so the order of these statements
                    ' alone fixes the position of every size. Inserting a new size between DN 65
                    ' and DN 80 would move DN 80 from position 2 to 3 and every later entry up by
                    ' one, changing what any stored ListView2 position points at.
                    ListItem_6 = ListView2.Items.Add("DN 65")
                    ListItem_6 = ListView2.Items.Add("DN 80")
                    ListItem_6 = ListView2.Items.Add("DN 90")
                    ListItem_6 = ListView2.Items.Add("DN 100")
                    ListItem_6 = ListView2.Items.Add("DN 125")
                    ListItem_6 = ListView2.Items.Add("DN 150")
                    ListItem_6 = ListView2.Items.Add("DN 200")
                    ListItem_6 = ListView2.Items.Add("DN 250")
                    ListItem_6 = ListView2.Items.Add("DN 300")
                    ListItem_6 = ListView2.Items.Add("DN 350")
                    ListItem_6 = ListView2.Items.Add("DN 400")
                    ListItem_6 = ListView2.Items.Add("DN 500")

                    ' Focus moves to the size list before the first entry is selected, so keyboard
                    ' input continues in ListView2. Selecting item 0 raises ListView2's selection
                    ' events on the freshly filled list.
                    ListView2.Focus()
                    ' Items(0) exists here because this branch has just added at least one size;
                    ' every branch in the handler adds two or more before selecting.
                    ListView2.Items(0).Selected = True
                End If

                ' Same radio states and size list as index 0; only BROJ_LW1 and the two images
                ' differ.
                If ListView1.FocusedItem.Index = 1 Then
                    ' BROJ_LW1 becomes 1 only when this branch runs. A focused index with no
                    ' branch in the active family does not touch it. For example, after fitting 1
                    ' a double-click on index 7 in this family leaves BROJ_LW1 at 1 and the
                    ' pictures and sizes of fitting 1 in place, while rotiraj_boks still runs at
                    ' the end.
                    BROJ_LW1 = 1
                    BROJ_LW2 = 0

                    RadioButton3.Enabled = True
                    RadioButton4.Enabled = True
                    RadioButton5.Enabled = True
                    RadioButton6.Enabled = False
                    RadioButton7.Enabled = False

                    ' As for index 0, the call comes after RadioButton6 and RadioButton7 have been
                    ' disabled. At the moment of the call, PictureBox1, PictureBox2 and ListView2
                    ' still hold whatever the previous double-click left in them, because the new
                    ' images and sizes are assigned only after it returns.
                    ispitaj_boju()

                    ' Index 1 reads the second image of ImageList3 and ImageListZ, and the branch
                    ' for index 0 read the first. If ImageList3 held only one image, this line
                    ' would fail and be skipped. PictureBox1 would then keep the picture of
                    ' fitting 0 while BROJ_LW1 already says 1.
                    PictureBox1.Image = ImageList3.Images(ListView1.FocusedItem.Index)
                    PictureBox2.Image = ImageListZ.Images(ListView1.FocusedItem.Index)

                    Dim ListItem_6 As New ListViewItem

                    ' If the previous fitting was index 2, 3 or 4 of this family, Clear removes
                    ' its sixteen entries before the thirteen below are added. Without it, DN 50
                    ' of this list would land at position 16 behind the old DN 800, and selecting
                    ' Items(0) would pick the old list's DN 50.
                    ListView2.Items.Clear()

                    ListItem_6 = ListView2.Items.Add("DN 50")
                    ListItem_6 = ListView2.Items.Add("DN 65")
                    ListItem_6 = ListView2.Items.Add("DN 80")
                    ListItem_6 = ListView2.Items.Add("DN 90")
                    ListItem_6 = ListView2.Items.Add("DN 100")
                    ListItem_6 = ListView2.Items.Add("DN 125")
                    ListItem_6 = ListView2.Items.Add("DN 150")
                    ListItem_6 = ListView2.Items.Add("DN 200")
                    ListItem_6 = ListView2.Items.Add("DN 250")
                    ListItem_6 = ListView2.Items.Add("DN 300")
                    ListItem_6 = ListView2.Items.Add("DN 350")
                    ListItem_6 = ListView2.Items.Add("DN 400")
                    ' This branch ends on DN 500 like index 0, so the two lists match entry by
                    ' entry. A size chosen by position names the same DN in both fittings:
                    ' position 9, for example, is DN 300 in each.
                    ListItem_6 = ListView2.Items.Add("DN 500")

                    ListView2.Focus()
                    ' Selecting Items(0) picks DN 50. Clear has already dropped any earlier
                    ' selection, so DN 50 is the only selected ListView2 item when this branch
                    ' finishes. That holds unless a later family block also matches and rebuilds
                    ' the list again.
                    ListView2.Items(0).Selected = True
                End If

                ' Indexes 2 to 4 extend the list of indexes 0 and 1 by DN 600, DN 700 and DN 800.
                ' Positions 0 to 12 name the same sizes in both lists.
                If ListView1.FocusedItem.Index = 2 Then
                    ' Index 2 is the first fitting in this family whose list reaches DN 800.
                    ' Indexes 3 and 4 fill the same sixteen sizes and set the same radio states.
                    ' BROJ_LW1, set to 2 here and to 3 or 4 there, together with the image
                    ' position, is therefore what tells these three fittings apart.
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

                    Dim ListItem_6 As New ListViewItem

                    ' Moving from fitting 0 or 1 to this one replaces thirteen entries with
                    ' sixteen, and moving back does the opposite. Positions 13 to 15 therefore
                    ' exist only while fitting 2, 3 or 4 of this family is the one shown.
                    ListView2.Items.Clear()

                    ' Sixteen sizes from DN 50 to DN 800. DN 600 sits at ListView2 index 13.
                    ListItem_6 = ListView2.Items.Add("DN 50")
                    ListItem_6 = ListView2.Items.Add("DN 65")
                    ListItem_6 = ListView2.Items.Add("DN 80")
                    ListItem_6 = ListView2.Items.Add("DN 90")
                    ListItem_6 = ListView2.Items.Add("DN 100")
                    ListItem_6 = ListView2.Items.Add("DN 125")
                    ListItem_6 = ListView2.Items.Add("DN 150")
                    ListItem_6 = ListView2.Items.Add("DN 200")
                    ListItem_6 = ListView2.Items.Add("DN 250")
                    ListItem_6 = ListView2.Items.Add("DN 300")
                    ListItem_6 = ListView2.Items.Add("DN 350")
                    ListItem_6 = ListView2.Items.Add("DN 400")
                    ListItem_6 = ListView2.Items.Add("DN 500")
                    ListItem_6 = ListView2.Items.Add("DN 600")
                    ListItem_6 = ListView2.Items.Add("DN 700")
                    ' DN 800 ends the list at position 15. From DN 50 at 0 to DN 500 at 12 the
                    ' positions equal those of fittings 0 and 1, so only positions 13 to 15 belong
                    ' to fittings 2, 3 and 4 alone.
                    ListItem_6 = ListView2.Items.Add("DN 800")

                    ' Focus is requested again in every branch. When two family blocks both match
                    ' the focused index, ListView2 receives Focus twice and Items(0) is selected
                    ' twice. The second time is on the list rebuilt by the later block.
                    ListView2.Focus()
                    ListView2.Items(0).Selected = True
                End If

                ' Index 3 repeats index 2 in every step except BROJ_LW1 and the image position.
                ' The ListView2 content, the radio states and the default selection are identical
                ' for the two fittings, so only the pictures and the stored number change between
                ' them.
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
                    ' PictureBox2 takes image 3 of ImageListZ here. This family reads positions 0
                    ' to 4 of ImageListZ, one per branch, so ImageListZ needs at least five images
                    ' for every fitting of the family to show its own picture.
                    PictureBox2.Image = ImageListZ.Images(ListView1.FocusedItem.Index)

                    Dim ListItem_6 As New ListViewItem

                    ListView2.Items.Clear()

                    ListItem_6 = ListView2.Items.Add("DN 50")
                    ListItem_6 = ListView2.Items.Add("DN 65")
                    ListItem_6 = ListView2.Items.Add("DN 80")
                    ListItem_6 = ListView2.Items.Add("DN 90")
                    ListItem_6 = ListView2.Items.Add("DN 100")
                    ListItem_6 = ListView2.Items.Add("DN 125")
                    ListItem_6 = ListView2.Items.Add("DN 150")
                    ListItem_6 = ListView2.Items.Add("DN 200")
                    ListItem_6 = ListView2.Items.Add("DN 250")
                    ListItem_6 = ListView2.Items.Add("DN 300")
                    ListItem_6 = ListView2.Items.Add("DN 350")
                    ListItem_6 = ListView2.Items.Add("DN 400")
                    ListItem_6 = ListView2.Items.Add("DN 500")
                    ListItem_6 = ListView2.Items.Add("DN 600")
                    ListItem_6 = ListView2.Items.Add("DN 700")
                    ListItem_6 = ListView2.Items.Add("DN 800")

                    ListView2.Focus()
                    ListView2.Items(0).Selected = True
                End If

                ' Index 4 is the last one handled for this family. A focused item at index 5 or
                ' more matches no branch here, so none of these assignments run for it. The panel
                ' then keeps the previous fitting's pictures, sizes and BROJ values.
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

                    Dim ListItem_6 As New ListViewItem

                    ListView2.Items.Clear()

                    ListItem_6 = ListView2.Items.Add("DN 50")
                    ListItem_6 = ListView2.Items.Add("DN 65")
                    ListItem_6 = ListView2.Items.Add("DN 80")
                    ListItem_6 = ListView2.Items.Add("DN 90")
                    ListItem_6 = ListView2.Items.Add("DN 100")
                    ListItem_6 = ListView2.Items.Add("DN 125")
                    ListItem_6 = ListView2.Items.Add("DN 150")
                    ListItem_6 = ListView2.Items.Add("DN 200")
                    ListItem_6 = ListView2.Items.Add("DN 250")
                    ListItem_6 = ListView2.Items.Add("DN 300")
                    ListItem_6 = ListView2.Items.Add("DN 350")
                    ListItem_6 = ListView2.Items.Add("DN 400")
                    ListItem_6 = ListView2.Items.Add("DN 500")
                    ListItem_6 = ListView2.Items.Add("DN 600")
                    ListItem_6 = ListView2.Items.Add("DN 700")
                    ListItem_6 = ListView2.Items.Add("DN 800")

                    ListView2.Focus()
                    ' After this line ListView2 holds DN 50 to DN 800 with DN 50 selected, and
                    ' control moves on to the Button3 test. That test is evaluated even when this
                    ' Button1 block has already run.
                    ListView2.Items(0).Selected = True
                End If

            End If


            ' Button3 family, with pictures from ImageList2 and ImageListPK and handled indexes 0
            ' to 7. Every fitting in it uses the same 14-entry series from DN 50 to DN 630.
            If Button3.UseVisualStyleBackColor = False Then

                ' Index 0 of this family sets the same radio states as every Button1 fitting. In
                ' this family only index 4 differs, so RadioButton6 must be cleared here again
                ' after that fitting has turned it on.
                If ListView1.FocusedItem.Index = 0 Then
                    BROJ_LW1 = 0
                    BROJ_LW2 = 0

                    RadioButton3.Enabled = True
                    RadioButton4.Enabled = True
                    RadioButton5.Enabled = True
                    RadioButton6.Enabled = False
                    RadioButton7.Enabled = False

                    ' As in the Button1 blocks, the call comes after the radio states are set and
                    ' before ImageList2, ImageListPK and ListView2 are touched. At that point the
                    ' old pictures and the old size list are still in place.
                    ispitaj_boju()

                    ' ImageList2 feeds PictureBox1 and ImageListPK feeds PictureBox2. Each needs
                    ' images at positions 0 to 7 for this family.
                    PictureBox1.Image = ImageList2.Images(ListView1.FocusedItem.Index)
                    ' PictureBox2 takes position 0 of ImageListPK. With this handler's error mode,
                    ' an ImageListPK holding fewer than eight images leaves PictureBox2 on its old
                    ' picture for each missing position. With six images, for instance, fittings 6
                    ' and 7 would keep whatever was shown before.
                    PictureBox2.Image = ImageListPK.Images(ListView1.FocusedItem.Index)

                    Dim ListItem_6 As New ListViewItem

                    ' Clear also empties a Button1 series left from an earlier double-click. After
                    ' switching from a Button1 fitting, its thirteen or sixteen entries are
                    ' replaced by these fourteen, and DN 63 appears at position 1 where DN 65
                    ' stood.
                    ListView2.Items.Clear()

                    ' This series is not the Button1 one: DN 63, 75, 110, 160, 315, 355 and 630
                    ' appear, and DN 65, 80, 100, 150, 300 and 350 do not. The same ListView2
                    ' index therefore names a different size here. For example, index 4 is DN 110
                    ' in this family and DN 100 in the Button1 family.
                    ListItem_6 = ListView2.Items.Add("DN 50")
                    ListItem_6 = ListView2.Items.Add("DN 63")
                    ListItem_6 = ListView2.Items.Add("DN 75")
                    ListItem_6 = ListView2.Items.Add("DN 90")
                    ListItem_6 = ListView2.Items.Add("DN 110")
                    ListItem_6 = ListView2.Items.Add("DN 125")
                    ListItem_6 = ListView2.Items.Add("DN 160")
                    ListItem_6 = ListView2.Items.Add("DN 200")
                    ListItem_6 = ListView2.Items.Add("DN 250")
                    ListItem_6 = ListView2.Items.Add("DN 315")
                    ListItem_6 = ListView2.Items.Add("DN 355")
                    ListItem_6 = ListView2.Items.Add("DN 400")
                    ListItem_6 = ListView2.Items.Add("DN 500")
                    ' DN 630 is the last entry, at position 13. This family's list is therefore
                    ' one entry longer than the Button1 list for fittings 0 and 1, and two entries
                    ' shorter than the one for fittings 2 to 4.
                    ListItem_6 = ListView2.Items.Add("DN 630")

                    ListView2.Focus()
                    ' The default selection is DN 50 at position 0, which is also DN 50 in the
                    ' Button1 lists. The starting size names the same DN in both families even
                    ' though most later positions differ.
                    ListView2.Items(0).Selected = True
                End If

                ' Index 1 matches index 0 in radio states and size list. Only BROJ_LW1, now 1, and
                ' the images at position 1 of ImageList2 and ImageListPK differ. Indexes 2, 3, 5,
                ' 6 and 7 follow the same pattern with their own numbers.
                If ListView1.FocusedItem.Index = 1 Then
                    BROJ_LW1 = 1
                    BROJ_LW2 = 0

                    RadioButton3.Enabled = True
                    RadioButton4.Enabled = True
                    RadioButton5.Enabled = True
                    RadioButton6.Enabled = False
                    RadioButton7.Enabled = False

                    ispitaj_boju()

                    PictureBox1.Image = ImageList2.Images(ListView1.FocusedItem.Index)
                    PictureBox2.Image = ImageListPK.Images(ListView1.FocusedItem.Index)

                    Dim ListItem_6 As New ListViewItem

                    ListView2.Items.Clear()

                    ListItem_6 = ListView2.Items.Add("DN 50")
                    ListItem_6 = ListView2.Items.Add("DN 63")
                    ListItem_6 = ListView2.Items.Add("DN 75")
                    ListItem_6 = ListView2.Items.Add("DN 90")
                    ListItem_6 = ListView2.Items.Add("DN 110")
                    ListItem_6 = ListView2.Items.Add("DN 125")
                    ListItem_6 = ListView2.Items.Add("DN 160")
                    ListItem_6 = ListView2.Items.Add("DN 200")
                    ListItem_6 = ListView2.Items.Add("DN 250")
                    ListItem_6 = ListView2.Items.Add("DN 315")
                    ListItem_6 = ListView2.Items.Add("DN 355")
                    ListItem_6 = ListView2.Items.Add("DN 400")
                    ListItem_6 = ListView2.Items.Add("DN 500")
                    ListItem_6 = ListView2.Items.Add("DN 630")

                    ListView2.Focus()
                    ListView2.Items(0).Selected = True
                End If

                ' Index 2 sets BROJ_LW1 to 2 and reads the pictures from position 2. Each test
                ' reads FocusedItem.Index afresh and compares it with a different constant, so
                ' within one family at most one of these branches matches a given double-click.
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

                    Dim ListItem_6 As New ListViewItem

                    ListView2.Items.Clear()

                    ListItem_6 = ListView2.Items.Add("DN 50")
                    ListItem_6 = ListView2.Items.Add("DN 63")
                    ListItem_6 = ListView2.Items.Add("DN 75")
                    ListItem_6 = ListView2.Items.Add("DN 90")
                    ListItem_6 = ListView2.Items.Add("DN 110")
                    ListItem_6 = ListView2.Items.Add("DN 125")
                    ListItem_6 = ListView2.Items.Add("DN 160")
                    ListItem_6 = ListView2.Items.Add("DN 200")
                    ListItem_6 = ListView2.Items.Add("DN 250")
                    ListItem_6 = ListView2.Items.Add("DN 315")
                    ListItem_6 = ListView2.Items.Add("DN 355")
                    ListItem_6 = ListView2.Items.Add("DN 400")
                    ListItem_6 = ListView2.Items.Add("DN 500")
                    ListItem_6 = ListView2.Items.Add("DN 630")

                    ListView2.Focus()
                    ListView2.Items(0).Selected = True
                End If

                ' Index 3 sets BROJ_LW1 to 3 with the same fourteen sizes. Moving between fitting
                ' 3 and fitting 2 or 5 changes only the pictures and BROJ_LW1. Even so, ListView2
                ' is rebuilt and its selection goes back to DN 50 at position 0, even if the user
                ' had picked another size before.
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

                    Dim ListItem_6 As New ListViewItem

                    ListView2.Items.Clear()

                    ListItem_6 = ListView2.Items.Add("DN 50")
                    ListItem_6 = ListView2.Items.Add("DN 63")
                    ListItem_6 = ListView2.Items.Add("DN 75")
                    ListItem_6 = ListView2.Items.Add("DN 90")
                    ListItem_6 = ListView2.Items.Add("DN 110")
                    ListItem_6 = ListView2.Items.Add("DN 125")
                    ListItem_6 = ListView2.Items.Add("DN 160")
                    ListItem_6 = ListView2.Items.Add("DN 200")
                    ListItem_6 = ListView2.Items.Add("DN 250")
                    ListItem_6 = ListView2.Items.Add("DN 315")
                    ListItem_6 = ListView2.Items.Add("DN 355")
                    ListItem_6 = ListView2.Items.Add("DN 400")
                    ListItem_6 = ListView2.Items.Add("DN 500")
                    ListItem_6 = ListView2.Items.Add("DN 630")

                    ListView2.Focus()
                    ListView2.Items(0).Selected = True
                End If

                ' Fitting 4 is the only one in the Button3 family that enables RadioButton6.
                If ListView1.FocusedItem.Index = 4 Then
                    ' In this family the value 4 in BROJ_LW1 always goes with RadioButton6
                    ' enabled. Both are set in this branch, and no other Button3 branch enables
                    ' RadioButton6.
                    BROJ_LW1 = 4
                    BROJ_LW2 = 0

                    RadioButton3.Enabled = True
                    RadioButton4.Enabled = True
                    RadioButton5.Enabled = True
                    ' RadioButton6 becomes available here, while RadioButton7 stays disabled as in
                    ' the rest of this family.
                    RadioButton6.Enabled = True
                    ' RadioButton7 is still disabled explicitly. If it was enabled by the Button5
                    ' fitting 11 branch, it does not stay available after this fitting is chosen.
                    RadioButton7.Enabled = False

                    ispitaj_boju()

                    PictureBox1.Image = ImageList2.Images(ListView1.FocusedItem.Index)
                    PictureBox2.Image = ImageListPK.Images(ListView1.FocusedItem.Index)

                    Dim ListItem_6 As New ListViewItem

                    ListView2.Items.Clear()

                    ListItem_6 = ListView2.Items.Add("DN 50")
                    ListItem_6 = ListView2.Items.Add("DN 63")
                    ListItem_6 = ListView2.Items.Add("DN 75")
                    ListItem_6 = ListView2.Items.Add("DN 90")
                    ListItem_6 = ListView2.Items.Add("DN 110")
                    ListItem_6 = ListView2.Items.Add("DN 125")
                    ListItem_6 = ListView2.Items.Add("DN 160")
                    ListItem_6 = ListView2.Items.Add("DN 200")
                    ListItem_6 = ListView2.Items.Add("DN 250")
                    ListItem_6 = ListView2.Items.Add("DN 315")
                    ListItem_6 = ListView2.Items.Add("DN 355")
                    ListItem_6 = ListView2.Items.Add("DN 400")
                    ListItem_6 = ListView2.Items.Add("DN 500")
                    ListItem_6 = ListView2.Items.Add("DN 630")

                    ListView2.Focus()
                    ' RadioButton6 is now available, yet the default size is still DN 50 at
                    ' position 0. The list is the same fourteen sizes as for fittings 0 to 3, so
                    ' enabling the extra option does not change which sizes can be picked.
                    ListView2.Items(0).Selected = True
                End If

                ' Index 5 turns RadioButton6 off again. Moving from fitting 4 to fitting 5 removes
                ' that option while the size list stays the same fourteen entries, and BROJ_LW1
                ' becomes 5.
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

                    Dim ListItem_6 As New ListViewItem

                    ListView2.Items.Clear()

                    ListItem_6 = ListView2.Items.Add("DN 50")
                    ListItem_6 = ListView2.Items.Add("DN 63")
                    ListItem_6 = ListView2.Items.Add("DN 75")
                    ListItem_6 = ListView2.Items.Add("DN 90")
                    ListItem_6 = ListView2.Items.Add("DN 110")
                    ListItem_6 = ListView2.Items.Add("DN 125")
                    ListItem_6 = ListView2.Items.Add("DN 160")
                    ListItem_6 = ListView2.Items.Add("DN 200")
                    ListItem_6 = ListView2.Items.Add("DN 250")
                    ListItem_6 = ListView2.Items.Add("DN 315")
                    ListItem_6 = ListView2.Items.Add("DN 355")
                    ListItem_6 = ListView2.Items.Add("DN 400")
                    ListItem_6 = ListView2.Items.Add("DN 500")
                    ListItem_6 = ListView2.Items.Add("DN 630")

                    ListView2.Focus()
                    ListView2.Items(0).Selected = True
                End If

                ' Index 6 of the Button3 family sets BROJ_LW1 to 6 and takes the pictures from
                ' position 6 of ImageList2 and ImageListPK. Apart from those numbers, the radio
                ' states and the fourteen-size list are those of fittings 0 to 3, 5 and 7.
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

                    Dim ListItem_6 As New ListViewItem

                    ListView2.Items.Clear()

                    ListItem_6 = ListView2.Items.Add("DN 50")
                    ListItem_6 = ListView2.Items.Add("DN 63")
                    ListItem_6 = ListView2.Items.Add("DN 75")
                    ListItem_6 = ListView2.Items.Add("DN 90")
                    ListItem_6 = ListView2.Items.Add("DN 110")
                    ListItem_6 = ListView2.Items.Add("DN 125")
                    ListItem_6 = ListView2.Items.Add("DN 160")
                    ListItem_6 = ListView2.Items.Add("DN 200")
                    ListItem_6 = ListView2.Items.Add("DN 250")
                    ListItem_6 = ListView2.Items.Add("DN 315")
                    ListItem_6 = ListView2.Items.Add("DN 355")
                    ListItem_6 = ListView2.Items.Add("DN 400")
                    ListItem_6 = ListView2.Items.Add("DN 500")
                    ListItem_6 = ListView2.Items.Add("DN 630")

                    ListView2.Focus()
                    ListView2.Items(0).Selected = True
                End If

                ' Index 7 is the last one handled in the Button3 family, which is why ImageList2
                ' and ImageListPK need eight images each. Any focused index from 8 upward runs
                ' none of these blocks.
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

                    Dim ListItem_6 As New ListViewItem

                    ListView2.Items.Clear()

                    ListItem_6 = ListView2.Items.Add("DN 50")
                    ListItem_6 = ListView2.Items.Add("DN 63")
                    ListItem_6 = ListView2.Items.Add("DN 75")
                    ListItem_6 = ListView2.Items.Add("DN 90")
                    ListItem_6 = ListView2.Items.Add("DN 110")
                    ListItem_6 = ListView2.Items.Add("DN 125")
                    ListItem_6 = ListView2.Items.Add("DN 160")
                    ListItem_6 = ListView2.Items.Add("DN 200")
                    ListItem_6 = ListView2.Items.Add("DN 250")
                    ListItem_6 = ListView2.Items.Add("DN 315")
                    ListItem_6 = ListView2.Items.Add("DN 355")
                    ListItem_6 = ListView2.Items.Add("DN 400")
                    ListItem_6 = ListView2.Items.Add("DN 500")
                    ListItem_6 = ListView2.Items.Add("DN 630")

                    ListView2.Focus()
                    ' This is the last statement of the Button3 family. The Button2 test that
                    ' follows is checked whether or not any Button3 branch ran.
                    ListView2.Items(0).Selected = True
                End If
            End If

            ' Button2 family, with pictures from ImageList5 and ImageListV and handled indexes 0
            ' to 2. Its sizes start at DN 200 rather than DN 50 or DN 80.
            If (Button2.UseVisualStyleBackColor = False) Then

                ' With Button2 active, index 0 is the one fitting whose list runs past DN 800,
                ' because indexes 1 and 2 stop there. Its radio states are still the plain ones,
                ' with RadioButton6 and RadioButton7 disabled.
                If ListView1.FocusedItem.Index = 0 Then
                    BROJ_LW1 = 0
                    BROJ_LW2 = 0

                    RadioButton3.Enabled = True
                    RadioButton4.Enabled = True
                    RadioButton5.Enabled = True
                    RadioButton6.Enabled = False
                    RadioButton7.Enabled = False

                    ispitaj_boju()

                    ' ImageList5 and ImageListV need images at positions 0 to 2 for this family.
                    PictureBox1.Image = ImageList5.Images(ListView1.FocusedItem.Index)
                    ' PictureBox2 takes position 0 of ImageListV. This handler reads ImageList5
                    ' and ImageListV only at positions 0 to 2, so images at position 3 or later in
                    ' those lists are not shown by it.
                    PictureBox2.Image = ImageListV.Images(ListView1.FocusedItem.Index)

                    Dim ListItem_6 As New ListViewItem

                    ' Coming from a Button3 fitting, Clear removes fourteen entries that began
                    ' with DN 50. Afterwards position 0 is DN 200, so the Items(0) selected at the
                    ' end of this branch now names DN 200 instead of DN 50.
                    ListView2.Items.Clear()

                    ' Sixteen sizes from DN 200 to DN 1800, including DN 450, which no other
                    ' family offers. DN 1000 is at index 11.
                    ListItem_6 = ListView2.Items.Add("DN 200")
                    ListItem_6 = ListView2.Items.Add("DN 250")
                    ListItem_6 = ListView2.Items.Add("DN 300")
                    ListItem_6 = ListView2.Items.Add("DN 350")
                    ListItem_6 = ListView2.Items.Add("DN 400")
                    ListItem_6 = ListView2.Items.Add("DN 450")
                    ListItem_6 = ListView2.Items.Add("DN 500")
                    ListItem_6 = ListView2.Items.Add("DN 600")
                    ListItem_6 = ListView2.Items.Add("DN 700")
                    ListItem_6 = ListView2.Items.Add("DN 800")
                    ListItem_6 = ListView2.Items.Add("DN 900")
                    ListItem_6 = ListView2.Items.Add("DN 1000")
                    ListItem_6 = ListView2.Items.Add("DN 1200")
                    ListItem_6 = ListView2.Items.Add("DN 1400")
                    ListItem_6 = ListView2.Items.Add("DN 1600")
                    ' DN 1800 is the last entry, at position 15. Above DN 1000 the sizes rise in
                    ' steps of 200: DN 1200, 1400, 1600 and 1800 sit at positions 12 to 15.
                    ListItem_6 = ListView2.Items.Add("DN 1800")

                    ListView2.Focus()
                    ListView2.Items(0).Selected = True
                End If

                ' Index 1 keeps the radio states of index 0 but a shorter list. Fitting 0 has DN
                ' 1000 at position 11, while this list ends at position 9, so positions 10 to 15
                ' no longer exist after switching to this fitting.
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

                    Dim ListItem_6 As New ListViewItem

                    ListView2.Items.Clear()

                    ' Ten sizes from DN 200 to DN 800. They are the first ten entries of the index
                    ' 0 list, so positions 0 to 9 name the same sizes in both.
                    ListItem_6 = ListView2.Items.Add("DN 200")
                    ListItem_6 = ListView2.Items.Add("DN 250")
                    ListItem_6 = ListView2.Items.Add("DN 300")
                    ListItem_6 = ListView2.Items.Add("DN 350")
                    ListItem_6 = ListView2.Items.Add("DN 400")
                    ListItem_6 = ListView2.Items.Add("DN 450")
                    ListItem_6 = ListView2.Items.Add("DN 500")
                    ListItem_6 = ListView2.Items.Add("DN 600")
                    ListItem_6 = ListView2.Items.Add("DN 700")
                    ' DN 800 at position 9 is the last entry. The sizes from DN 900 upward that
                    ' fitting 0 offers are not in this list.
                    ListItem_6 = ListView2.Items.Add("DN 800")

                    ListView2.Focus()
                    ListView2.Items(0).Selected = True
                End If

                ' Index 2 copies index 1 except for BROJ_LW1, which becomes 2, and the images at
                ' position 2. The two fittings share all ten sizes and the DN 200 default.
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

                    Dim ListItem_6 As New ListViewItem

                    ListView2.Items.Clear()

                    ListItem_6 = ListView2.Items.Add("DN 200")
                    ListItem_6 = ListView2.Items.Add("DN 250")
                    ListItem_6 = ListView2.Items.Add("DN 300")
                    ListItem_6 = ListView2.Items.Add("DN 350")
                    ListItem_6 = ListView2.Items.Add("DN 400")
                    ListItem_6 = ListView2.Items.Add("DN 450")
                    ListItem_6 = ListView2.Items.Add("DN 500")
                    ListItem_6 = ListView2.Items.Add("DN 600")
                    ListItem_6 = ListView2.Items.Add("DN 700")
                    ListItem_6 = ListView2.Items.Add("DN 800")

                    ListView2.Focus()
                    ' Index 2 is the last one handled for Button2. A focused item at position 3 or
                    ' higher leaves the pictures, the size list and the BROJ values from the
                    ' previous double-click in place.
                    ListView2.Items(0).Selected = True

                End If

            End If


            ' Button4 family, with only indexes 0 and 1 handled. Both picture boxes take from
            ' ImageListH at the same position and so show the same image.
            If (Button4.UseVisualStyleBackColor = False) Then

                ' Index 0 of the Button4 family. The radio states match the plain fittings of
                ' every other family, with RadioButton6 and RadioButton7 disabled.
                If ListView1.FocusedItem.Index = 0 Then
                    BROJ_LW1 = 0
                    BROJ_LW2 = 0

                    RadioButton3.Enabled = True
                    RadioButton4.Enabled = True
                    RadioButton5.Enabled = True
                    RadioButton6.Enabled = False
                    RadioButton7.Enabled = False

                    ispitaj_boju()

                    PictureBox1.Image = ImageListH.Images(ListView1.FocusedItem.Index)
                    ' Both lines read ImageListH at position 0. Only positions 0 and 1 are read in
                    ' this family, so two images in ImageListH cover both of its fittings.
                    PictureBox2.Image = ImageListH.Images(ListView1.FocusedItem.Index)

                    Dim ListItem_6 As New ListViewItem

                    ' Clear matters even more here, because the new list is so short. Without it,
                    ' NO 80 would follow up to 106 earlier entries, and Items(0) would still be
                    ' the first size of the previous fitting.
                    ListView2.Items.Clear()

                    ' Two entries that carry the prefix NO instead of DN. Any code that reads the
                    ' ListView2 text sees that prefix for this family.
                    ListItem_6 = ListView2.Items.Add("NO 80")
                    ' NO 100 is at position 1, the last entry. NO 80 at position 0 becomes the
                    ' default selection below.
                    ListItem_6 = ListView2.Items.Add("NO 100")

                    ListView2.Focus()
                    ' Selecting position 0 picks NO 80. With two entries, this list has the fewest
                    ' sizes of any fitting handled in this handler.
                    ListView2.Items(0).Selected = True
                End If

                ' Index 1 is the last one handled in the Button4 family. It repeats index 0 step
                ' for step, apart from BROJ_LW1 being 1 and ImageListH being read at position 1.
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

                    Dim ListItem_6 As New ListViewItem

                    ListView2.Items.Clear()

                    ListItem_6 = ListView2.Items.Add("NO 80")
                    ListItem_6 = ListView2.Items.Add("NO 100")

                    ListView2.Focus()
                    ' The Button4 block ends after this branch. A focused index of 2 or more does
                    ' nothing here, and control goes on to the Button5 test.
                    ListView2.Items(0).Selected = True
                End If

            End If


            ' Button5 family, with pictures from ImageList1 and ImageListFP and handled indexes 0
            ' to 11.
            If Button5.UseVisualStyleBackColor = False Then

                ' Index 0 of Button5. The same radio states and the same eighteen-size list are
                ' repeated for indexes 1 to 6, each with its own BROJ_LW1 and image position.
                If ListView1.FocusedItem.Index = 0 Then
                    BROJ_LW1 = 0
                    BROJ_LW2 = 0

                    RadioButton3.Enabled = True
                    RadioButton4.Enabled = True
                    RadioButton5.Enabled = True
                    RadioButton6.Enabled = False
                    RadioButton7.Enabled = False

                    ispitaj_boju()

                    ' ImageList1 and ImageListFP need an image at each position from 0 to 11,
                    ' twelve per list, for this family.
                    PictureBox1.Image = ImageList1.Images(ListView1.FocusedItem.Index)
                    ' PictureBox2 takes position 0 of ImageListFP. This family reaches index 11,
                    ' so if ImageList1 or ImageListFP has fewer than twelve images, the picture
                    ' stays unchanged for each missing position.
                    PictureBox2.Image = ImageListFP.Images(ListView1.FocusedItem.Index)

                    Dim ListItem_6 As New ListViewItem

                    ' Coming from a Button2 fitting whose list began at DN 200, the rebuilt list
                    ' puts DN 80 at position 0 and DN 200 at position 4.
                    ListView2.Items.Clear()

                    ' Eighteen sizes from DN 80 to DN 1800. Indexes 0 to 6 of this family all use
                    ' this list, so DN 1000 is always at index 13.
                    ListItem_6 = ListView2.Items.Add("DN 80")
                    ListItem_6 = ListView2.Items.Add("DN 100")
                    ListItem_6 = ListView2.Items.Add("DN 125")
                    ListItem_6 = ListView2.Items.Add("DN 150")
                    ListItem_6 = ListView2.Items.Add("DN 200")
                    ListItem_6 = ListView2.Items.Add("DN 250")
                    ListItem_6 = ListView2.Items.Add("DN 300")
                    ListItem_6 = ListView2.Items.Add("DN 400")
                    ListItem_6 = ListView2.Items.Add("DN 500")
                    ListItem_6 = ListView2.Items.Add("DN 600")
                    ListItem_6 = ListView2.Items.Add("DN 700")
                    ListItem_6 = ListView2.Items.Add("DN 800")
                    ListItem_6 = ListView2.Items.Add("DN 900")
                    ListItem_6 = ListView2.Items.Add("DN 1000")
                    ListItem_6 = ListView2.Items.Add("DN 1200")
                    ListItem_6 = ListView2.Items.Add("DN 1400")
                    ListItem_6 = ListView2.Items.Add("DN 1600")
                    ' DN 1800 at position 17 closes the list. The list has no DN 350 between DN
                    ' 300 and DN 400, so DN 400 sits at position 7.
                    ListItem_6 = ListView2.Items.Add("DN 1800")

                    ListView2.Focus()
                    ListView2.Items(0).Selected = True
                End If

                ' Index 1 of Button5 repeats index 0 with BROJ_LW1 set to 1 and the images taken
                ' from position 1. Indexes 2 to 6 that follow are built the same way, each storing
                ' its own index in BROJ_LW1.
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

                    Dim ListItem_6 As New ListViewItem

                    ListView2.Items.Clear()

                    ListItem_6 = ListView2.Items.Add("DN 80")
                    ListItem_6 = ListView2.Items.Add("DN 100")
                    ListItem_6 = ListView2.Items.Add("DN 125")
                    ListItem_6 = ListView2.Items.Add("DN 150")
                    ListItem_6 = ListView2.Items.Add("DN 200")
                    ListItem_6 = ListView2.Items.Add("DN 250")
                    ListItem_6 = ListView2.Items.Add("DN 300")
                    ListItem_6 = ListView2.Items.Add("DN 400")
                    ListItem_6 = ListView2.Items.Add("DN 500")
                    ListItem_6 = ListView2.Items.Add("DN 600")
                    ListItem_6 = ListView2.Items.Add("DN 700")
                    ListItem_6 = ListView2.Items.Add("DN 800")
                    ListItem_6 = ListView2.Items.Add("DN 900")
                    ListItem_6 = ListView2.Items.Add("DN 1000")
                    ListItem_6 = ListView2.Items.Add("DN 1200")
                    ListItem_6 = ListView2.Items.Add("DN 1400")
                    ListItem_6 = ListView2.Items.Add("DN 1600")
                    ListItem_6 = ListView2.Items.Add("DN 1800")

                    ListView2.Focus()
                    ListView2.Items(0).Selected = True

                End If

                ' At index 2 the size list and radio states are those of index 0. Only the images
                ' at position 2 and BROJ_LW1 = 2 tell this fitting apart.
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

                    Dim ListItem_6 As New ListViewItem

                    ListView2.Items.Clear()

                    ListItem_6 = ListView2.Items.Add("DN 80")
                    ListItem_6 = ListView2.Items.Add("DN 100")
                    ListItem_6 = ListView2.Items.Add("DN 125")
                    ListItem_6 = ListView2.Items.Add("DN 150")
                    ListItem_6 = ListView2.Items.Add("DN 200")
                    ListItem_6 = ListView2.Items.Add("DN 250")
                    ListItem_6 = ListView2.Items.Add("DN 300")
                    ListItem_6 = ListView2.Items.Add("DN 400")
                    ListItem_6 = ListView2.Items.Add("DN 500")
                    ListItem_6 = ListView2.Items.Add("DN 600")
                    ListItem_6 = ListView2.Items.Add("DN 700")
                    ListItem_6 = ListView2.Items.Add("DN 800")
                    ListItem_6 = ListView2.Items.Add("DN 900")
                    ListItem_6 = ListView2.Items.Add("DN 1000")
                    ListItem_6 = ListView2.Items.Add("DN 1200")
                    ListItem_6 = ListView2.Items.Add("DN 1400")
                    ListItem_6 = ListView2.Items.Add("DN 1600")
                    ListItem_6 = ListView2.Items.Add("DN 1800")

                    ListView2.Focus()
                    ListView2.Items(0).Selected = True
                End If

                ' Index 3. Suppose the user picked DN 1000 at position 13 for fitting 2 and then
                ' double-clicks this fitting. The list is rebuilt and the selection moves back to
                ' DN 80 at position 0.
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

                    Dim ListItem_6 As New ListViewItem

                    ListView2.Items.Clear()

                    ListItem_6 = ListView2.Items.Add("DN 80")
                    ListItem_6 = ListView2.Items.Add("DN 100")
                    ListItem_6 = ListView2.Items.Add("DN 125")
                    ListItem_6 = ListView2.Items.Add("DN 150")
                    ListItem_6 = ListView2.Items.Add("DN 200")
                    ListItem_6 = ListView2.Items.Add("DN 250")
                    ListItem_6 = ListView2.Items.Add("DN 300")
                    ListItem_6 = ListView2.Items.Add("DN 400")
                    ListItem_6 = ListView2.Items.Add("DN 500")
                    ListItem_6 = ListView2.Items.Add("DN 600")
                    ListItem_6 = ListView2.Items.Add("DN 700")
                    ListItem_6 = ListView2.Items.Add("DN 800")
                    ListItem_6 = ListView2.Items.Add("DN 900")
                    ListItem_6 = ListView2.Items.Add("DN 1000")
                    ListItem_6 = ListView2.Items.Add("DN 1200")
                    ListItem_6 = ListView2.Items.Add("DN 1400")
                    ListItem_6 = ListView2.Items.Add("DN 1600")
                    ListItem_6 = ListView2.Items.Add("DN 1800")

                    ListView2.Focus()
                    ListView2.Items(0).Selected = True
                End If

                ' Index 4 keeps the step order used in every branch. First the BROJ values, then
                ' the radio states and ispitaj_boju, then the images, then Clear and the refill,
                ' and finally Focus and the selection.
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

                    Dim ListItem_6 As New ListViewItem

                    ListView2.Items.Clear()

                    ListItem_6 = ListView2.Items.Add("DN 80")
                    ListItem_6 = ListView2.Items.Add("DN 100")
                    ListItem_6 = ListView2.Items.Add("DN 125")
                    ListItem_6 = ListView2.Items.Add("DN 150")
                    ListItem_6 = ListView2.Items.Add("DN 200")
                    ListItem_6 = ListView2.Items.Add("DN 250")
                    ListItem_6 = ListView2.Items.Add("DN 300")
                    ListItem_6 = ListView2.Items.Add("DN 400")
                    ListItem_6 = ListView2.Items.Add("DN 500")
                    ListItem_6 = ListView2.Items.Add("DN 600")
                    ListItem_6 = ListView2.Items.Add("DN 700")
                    ListItem_6 = ListView2.Items.Add("DN 800")
                    ListItem_6 = ListView2.Items.Add("DN 900")
                    ListItem_6 = ListView2.Items.Add("DN 1000")
                    ListItem_6 = ListView2.Items.Add("DN 1200")
                    ListItem_6 = ListView2.Items.Add("DN 1400")
                    ListItem_6 = ListView2.Items.Add("DN 1600")
                    ListItem_6 = ListView2.Items.Add("DN 1800")

                    ListView2.Focus()
                    ListView2.Items(0).Selected = True
                End If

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

                    Dim ListItem_6 As New ListViewItem

                    ListView2.Items.Clear()

                    ListItem_6 = ListView2.Items.Add("DN 80")
                    ListItem_6 = ListView2.Items.Add("DN 100")
                    ListItem_6 = ListView2.Items.Add("DN 125")
                    ListItem_6 = ListView2.Items.Add("DN 150")
                    ListItem_6 = ListView2.Items.Add("DN 200")
                    ListItem_6 = ListView2.Items.Add("DN 250")
                    ListItem_6 = ListView2.Items.Add("DN 300")
                    ListItem_6 = ListView2.Items.Add("DN 400")
                    ListItem_6 = ListView2.Items.Add("DN 500")
                    ListItem_6 = ListView2.Items.Add("DN 600")
                    ListItem_6 = ListView2.Items.Add("DN 700")
                    ListItem_6 = ListView2.Items.Add("DN 800")
                    ListItem_6 = ListView2.Items.Add("DN 900")
                    ListItem_6 = ListView2.Items.Add("DN 1000")
                    ListItem_6 = ListView2.Items.Add("DN 1200")
                    ListItem_6 = ListView2.Items.Add("DN 1400")
                    ListItem_6 = ListView2.Items.Add("DN 1600")
                    ListItem_6 = ListView2.Items.Add("DN 1800")

                    ListView2.Focus()
                    ListView2.Items(0).Selected = True
                End If

                ' Index 6 is the last Button5 fitting with the eighteen-size list. From index 7
                ' onward the lists change in length and form.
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

                    Dim ListItem_6 As New ListViewItem

                    ListView2.Items.Clear()

                    ListItem_6 = ListView2.Items.Add("DN 80")
                    ListItem_6 = ListView2.Items.Add("DN 100")
                    ListItem_6 = ListView2.Items.Add("DN 125")
                    ListItem_6 = ListView2.Items.Add("DN 150")
                    ListItem_6 = ListView2.Items.Add("DN 200")
                    ListItem_6 = ListView2.Items.Add("DN 250")
                    ListItem_6 = ListView2.Items.Add("DN 300")
                    ListItem_6 = ListView2.Items.Add("DN 400")
                    ListItem_6 = ListView2.Items.Add("DN 500")
                    ListItem_6 = ListView2.Items.Add("DN 600")
                    ListItem_6 = ListView2.Items.Add("DN 700")
                    ListItem_6 = ListView2.Items.Add("DN 800")
                    ListItem_6 = ListView2.Items.Add("DN 900")
                    ListItem_6 = ListView2.Items.Add("DN 1000")
                    ListItem_6 = ListView2.Items.Add("DN 1200")
                    ListItem_6 = ListView2.Items.Add("DN 1400")
                    ListItem_6 = ListView2.Items.Add("DN 1600")
                    ListItem_6 = ListView2.Items.Add("DN 1800")

                    ListView2.Focus()
                    ListView2.Items(0).Selected = True
                End If

                ' Index 7 switches ListView2 from single sizes to size pairs. The radio states
                ' stay the plain ones, with RadioButton6 and RadioButton7 disabled, and BROJ_LW1
                ' becomes 7.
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

                    Dim ListItem_6 As New ListViewItem

                    ListView2.Items.Clear()

                    ' Size pairs with the larger size first, ordered by that larger size: 40
                    ' entries from DN 80x50 to DN 1600x1400. DN 80x50 is the default selection.
                    ListItem_6 = ListView2.Items.Add("DN 80x50")
                    ' DN 80x65 at position 1 is one of the two entries that the fitting 10 list
                    ' leaves out. The other is DN 100x65 at position 3.
                    ListItem_6 = ListView2.Items.Add("DN 80x65")
                    ListItem_6 = ListView2.Items.Add("DN 100x50")
                    ListItem_6 = ListView2.Items.Add("DN 100x65")
                    ListItem_6 = ListView2.Items.Add("DN 100x80")
                    ListItem_6 = ListView2.Items.Add("DN 125x50")
                    ListItem_6 = ListView2.Items.Add("DN 125x80")
                    ' Within each larger size the second size rises. DN 125x50, DN 125x80 and DN
                    ' 125x100 take positions 5 to 7.
                    ListItem_6 = ListView2.Items.Add("DN 125x100")
                    ListItem_6 = ListView2.Items.Add("DN 150x80")
                    ListItem_6 = ListView2.Items.Add("DN 150x100")
                    ListItem_6 = ListView2.Items.Add("DN 150x125")
                    ListItem_6 = ListView2.Items.Add("DN 200x80")
                    ListItem_6 = ListView2.Items.Add("DN 200x100")
                    ListItem_6 = ListView2.Items.Add("DN 200x125")
                    ListItem_6 = ListView2.Items.Add("DN 200x150")
                    ListItem_6 = ListView2.Items.Add("DN 250x125")
                    ListItem_6 = ListView2.Items.Add("DN 250x150")
                    ListItem_6 = ListView2.Items.Add("DN 250x150")
                    ListItem_6 = ListView2.Items.Add("DN 250x200")
                    ListItem_6 = ListView2.Items.Add("DN 300x150")
                    ListItem_6 = ListView2.Items.Add("DN 300x200")
                    ListItem_6 = ListView2.Items.Add("DN 300x250")
                    ListItem_6 = ListView2.Items.Add("DN 400x200")
                    ListItem_6 = ListView2.Items.Add("DN 400x250")
                    ListItem_6 = ListView2.Items.Add("DN 400x300")
                    ' DN 500x400 at position 25 is the only pair in this list whose first size is
                    ' DN 500.
                    ListItem_6 = ListView2.Items.Add("DN 500x400")
                    ListItem_6 = ListView2.Items.Add("DN 600x400")
                    ListItem_6 = ListView2.Items.Add("DN 600x500")
                    ListItem_6 = ListView2.Items.Add("DN 700x500")
                    ListItem_6 = ListView2.Items.Add("DN 700x600")
                    ListItem_6 = ListView2.Items.Add("DN 800x600")
                    ListItem_6 = ListView2.Items.Add("DN 800x700")
                    ListItem_6 = ListView2.Items.Add("DN 900x700")
                    ListItem_6 = ListView2.Items.Add("DN 900x800")
                    ListItem_6 = ListView2.Items.Add("DN 1000x800")
                    ListItem_6 = ListView2.Items.Add("DN 1000x900")
                    ListItem_6 = ListView2.Items.Add("DN 1200x1000")
                    ListItem_6 = ListView2.Items.Add("DN 1400x1200")
                    ListItem_6 = ListView2.Items.Add("DN 1600x1200")
                    ' DN 1600x1400 is the last entry, at position 39. DN 1200x1000 and DN
                    ' 1400x1200 sit at positions 36 and 37.
                    ListItem_6 = ListView2.Items.Add("DN 1600x1400")

                    ListView2.Focus()
                    ' The default selection is DN 80x50 at position 0, the same first entry as in
                    ' the fitting 10 list, so both pair lists open on the same size.
                    ListView2.Items(0).Selected = True
                End If

                ' Fitting 8 enables RadioButton6 but keeps RadioButton7 disabled.
                If ListView1.FocusedItem.Index = 8 Then
                    ' BROJ_LW1 becomes 8, one of the three Button5 values that go with
                    ' RadioButton6 enabled. The other two are 10 and 11.
                    BROJ_LW1 = 8
                    BROJ_LW2 = 0

                    RadioButton3.Enabled = True
                    RadioButton4.Enabled = True
                    RadioButton5.Enabled = True
                    ' RadioButton6 is on here. Fitting 9, handled next, turns it off again while
                    ' using the same fifteen sizes.
                    RadioButton6.Enabled = True
                    RadioButton7.Enabled = False
                    ispitaj_boju()

                    PictureBox1.Image = ImageList1.Images(ListView1.FocusedItem.Index)
                    PictureBox2.Image = ImageListFP.Images(ListView1.FocusedItem.Index)

                    Dim ListItem_6 As New ListViewItem

                    ' Coming from fitting 7, Clear removes forty pair entries, and the fifteen
                    ' single sizes that follow replace them. Positions above 14 no longer exist
                    ' after this branch.
                    ListView2.Items.Clear()

                    ' Fifteen sizes from DN 80 to DN 1200. This is the index 0 list with the last
                    ' three entries, DN 1400 to DN 1800, left out.
                    ListItem_6 = ListView2.Items.Add("DN 80")
                    ListItem_6 = ListView2.Items.Add("DN 100")
                    ListItem_6 = ListView2.Items.Add("DN 125")
                    ListItem_6 = ListView2.Items.Add("DN 150")
                    ListItem_6 = ListView2.Items.Add("DN 200")
                    ListItem_6 = ListView2.Items.Add("DN 250")
                    ListItem_6 = ListView2.Items.Add("DN 300")
                    ListItem_6 = ListView2.Items.Add("DN 400")
                    ListItem_6 = ListView2.Items.Add("DN 500")
                    ListItem_6 = ListView2.Items.Add("DN 600")
                    ListItem_6 = ListView2.Items.Add("DN 700")
                    ListItem_6 = ListView2.Items.Add("DN 800")
                    ListItem_6 = ListView2.Items.Add("DN 900")
                    ListItem_6 = ListView2.Items.Add("DN 1000")
                    ' DN 1200 at position 14 is the last entry in this list.
                    ListItem_6 = ListView2.Items.Add("DN 1200")

                    ListView2.Focus()
                    ListView2.Items(0).Selected = True
                End If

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
                    ' The pictures come from position 9 of ImageList1 and ImageListFP. Fittings 8
                    ' and 9 share the size list, so besides RadioButton6 and BROJ_LW1, these
                    ' pictures are what change between them.
                    PictureBox2.Image = ImageListFP.Images(ListView1.FocusedItem.Index)

                    Dim ListItem_6 As New ListViewItem

                    ListView2.Items.Clear()

                    ' Same fifteen sizes as fitting 8, DN 80 to DN 1200, while the radio states
                    ' match the plain fittings with RadioButton6 disabled.
                    ListItem_6 = ListView2.Items.Add("DN 80")
                    ListItem_6 = ListView2.Items.Add("DN 100")
                    ListItem_6 = ListView2.Items.Add("DN 125")
                    ListItem_6 = ListView2.Items.Add("DN 150")
                    ListItem_6 = ListView2.Items.Add("DN 200")
                    ListItem_6 = ListView2.Items.Add("DN 250")
                    ListItem_6 = ListView2.Items.Add("DN 300")
                    ListItem_6 = ListView2.Items.Add("DN 400")
                    ListItem_6 = ListView2.Items.Add("DN 500")
                    ListItem_6 = ListView2.Items.Add("DN 600")
                    ListItem_6 = ListView2.Items.Add("DN 700")
                    ListItem_6 = ListView2.Items.Add("DN 800")
                    ListItem_6 = ListView2.Items.Add("DN 900")
                    ListItem_6 = ListView2.Items.Add("DN 1000")
                    ListItem_6 = ListView2.Items.Add("DN 1200")

                    ListView2.Focus()
                    ListView2.Items(0).Selected = True
                End If

                ' Fitting 10 enables RadioButton6, like fitting 8.
                If ListView1.FocusedItem.Index = 10 Then
                    ' BROJ_LW1 becomes 10. In this family RadioButton6 is enabled only for the
                    ' fittings whose BROJ_LW1 is 8, 10 or 11.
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

                    Dim ListItem_6 As New ListViewItem

                    ListView2.Items.Clear()

                    ' Same pairs as the index 7 list but without DN 80x65 and DN 100x65, giving 38
                    ' entries instead of 40. Positions after the first entry shift by up to two:
                    ' DN 100x80 is at index 4 for fitting 7 and at index 2 here.
                    ListItem_6 = ListView2.Items.Add("DN 80x50")
                    ' DN 100x50 moves up to position 1, the slot that DN 80x65 holds in the
                    ' fitting 7 list.
                    ListItem_6 = ListView2.Items.Add("DN 100x50")
                    ListItem_6 = ListView2.Items.Add("DN 100x80")
                    ListItem_6 = ListView2.Items.Add("DN 125x50")
                    ListItem_6 = ListView2.Items.Add("DN 125x80")
                    ListItem_6 = ListView2.Items.Add("DN 125x100")
                    ListItem_6 = ListView2.Items.Add("DN 150x80")
                    ListItem_6 = ListView2.Items.Add("DN 150x100")
                    ListItem_6 = ListView2.Items.Add("DN 150x125")
                    ListItem_6 = ListView2.Items.Add("DN 200x80")
                    ListItem_6 = ListView2.Items.Add("DN 200x100")
                    ListItem_6 = ListView2.Items.Add("DN 200x125")
                    ListItem_6 = ListView2.Items.Add("DN 200x150")
                    ListItem_6 = ListView2.Items.Add("DN 250x125")
                    ListItem_6 = ListView2.Items.Add("DN 250x150")
                    ListItem_6 = ListView2.Items.Add("DN 250x150")
                    ListItem_6 = ListView2.Items.Add("DN 250x200")
                    ListItem_6 = ListView2.Items.Add("DN 300x150")
                    ListItem_6 = ListView2.Items.Add("DN 300x200")
                    ListItem_6 = ListView2.Items.Add("DN 300x250")
                    ListItem_6 = ListView2.Items.Add("DN 400x200")
                    ListItem_6 = ListView2.Items.Add("DN 400x250")
                    ListItem_6 = ListView2.Items.Add("DN 400x300")
                    ListItem_6 = ListView2.Items.Add("DN 500x400")
                    ListItem_6 = ListView2.Items.Add("DN 600x400")
                    ListItem_6 = ListView2.Items.Add("DN 600x500")
                    ListItem_6 = ListView2.Items.Add("DN 700x500")
                    ListItem_6 = ListView2.Items.Add("DN 700x600")
                    ListItem_6 = ListView2.Items.Add("DN 800x600")
                    ListItem_6 = ListView2.Items.Add("DN 800x700")
                    ListItem_6 = ListView2.Items.Add("DN 900x700")
                    ListItem_6 = ListView2.Items.Add("DN 900x800")
                    ListItem_6 = ListView2.Items.Add("DN 1000x800")
                    ListItem_6 = ListView2.Items.Add("DN 1000x900")
                    ListItem_6 = ListView2.Items.Add("DN 1200x1000")
                    ListItem_6 = ListView2.Items.Add("DN 1400x1200")
                    ListItem_6 = ListView2.Items.Add("DN 1600x1200")
                    ' DN 1600x1400 ends the list at position 37, two below its position 39 in the
                    ' fitting 7 list.
                    ListItem_6 = ListView2.Items.Add("DN 1600x1400")

                    ListView2.Focus()
                    ListView2.Items(0).Selected = True
                End If

                ' Fitting 11 is the only fitting in the panel that enables RadioButton7. It also
                ' enables RadioButton6, so all five options are available.
                If ListView1.FocusedItem.Index = 11 Then
                    ' BROJ_LW1 becomes 11, and this is the last Button5 fitting handled. Any
                    ' focused index of 12 or more in this family runs no Button5 branch.
                    BROJ_LW1 = 11
                    BROJ_LW2 = 0

                    RadioButton3.Enabled = True
                    RadioButton4.Enabled = True
                    RadioButton5.Enabled = True
                    RadioButton6.Enabled = True
                    ' This is the only line in the handler that sets RadioButton7 to True. Every
                    ' other branch sets it to False.
                    RadioButton7.Enabled = True

                    ispitaj_boju()

                    PictureBox1.Image = ImageList1.Images(ListView1.FocusedItem.Index)
                    PictureBox2.Image = ImageListFP.Images(ListView1.FocusedItem.Index)

                    Dim ListItem_6 As New ListViewItem

                    ListView2.Items.Clear()

                    ' Seven sizes from DN 80 to DN 300, the shortest DN list in this family.
                    ListItem_6 = ListView2.Items.Add("DN 80")
                    ListItem_6 = ListView2.Items.Add("DN 100")
                    ListItem_6 = ListView2.Items.Add("DN 125")
                    ListItem_6 = ListView2.Items.Add("DN 150")
                    ListItem_6 = ListView2.Items.Add("DN 200")
                    ListItem_6 = ListView2.Items.Add("DN 250")
                    ' DN 300 at position 6 is the last entry. Positions 0 to 6 name the same sizes
                    ' as in the fitting 0 list.
                    ListItem_6 = ListView2.Items.Add("DN 300")

                    ListView2.Focus()
                    ListView2.Items(0).Selected = True
                End If

            End If


            ' Button6 family, with pictures from ImageList4 and ImageListFK and handled indexes 0
            ' to 12, the widest range in the panel.
            If Button6.UseVisualStyleBackColor = False Then

                ' Index 0 of Button6 uses the plain radio states. In this family only indexes 3
                ' and 4 enable RadioButton6, and none enables RadioButton7.
                If ListView1.FocusedItem.Index = 0 Then
                    BROJ_LW1 = 0
                    BROJ_LW2 = 0

                    RadioButton3.Enabled = True
                    RadioButton4.Enabled = True
                    RadioButton5.Enabled = True
                    RadioButton6.Enabled = False
                    RadioButton7.Enabled = False

                    ispitaj_boju()

                    ' ImageList4 and ImageListFK need thirteen images each, positions 0 to 12, for
                    ' this family.
                    PictureBox1.Image = ImageList4.Images(ListView1.FocusedItem.Index)
                    ' PictureBox2 takes position 0 of ImageListFK. With thirteen fittings, this
                    ' family reads the most positions of any pair of image lists in the handler.
                    PictureBox2.Image = ImageListFK.Images(ListView1.FocusedItem.Index)

                    Dim ListItem_6 As New ListViewItem

                    ListView2.Items.Clear()

                    ' Nine sizes from DN 80 to DN 500.
                    ListItem_6 = ListView2.Items.Add("DN 80")
                    ListItem_6 = ListView2.Items.Add("DN 100")
                    ListItem_6 = ListView2.Items.Add("DN 125")
                    ListItem_6 = ListView2.Items.Add("DN 150")
                    ListItem_6 = ListView2.Items.Add("DN 200")
                    ListItem_6 = ListView2.Items.Add("DN 250")
                    ListItem_6 = ListView2.Items.Add("DN 300")
                    ListItem_6 = ListView2.Items.Add("DN 400")
                    ' DN 500 at position 8 ends this list. Positions 0 to 8 agree with the
                    ' eighteen-size list that index 1 uses.
                    ListItem_6 = ListView2.Items.Add("DN 500")

                    ListView2.Focus()
                    ListView2.Items(0).Selected = True
                End If

                ' Index 1 sets BROJ_LW1 to 1 and takes the images from position 1 of ImageList4
                ' and ImageListFK. The radio states are the plain ones.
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

                    Dim ListItem_6 As New ListViewItem

                    ListView2.Items.Clear()

                    ' Eighteen sizes from DN 80 to DN 1800. Indexes 1, 2 and 5 to 9 of this family
                    ' use the same list, so their positions match.
                    ListItem_6 = ListView2.Items.Add("DN 80")
                    ListItem_6 = ListView2.Items.Add("DN 100")
                    ListItem_6 = ListView2.Items.Add("DN 125")
                    ListItem_6 = ListView2.Items.Add("DN 150")
                    ListItem_6 = ListView2.Items.Add("DN 200")
                    ListItem_6 = ListView2.Items.Add("DN 250")
                    ListItem_6 = ListView2.Items.Add("DN 300")
                    ListItem_6 = ListView2.Items.Add("DN 400")
                    ListItem_6 = ListView2.Items.Add("DN 500")
                    ListItem_6 = ListView2.Items.Add("DN 600")
                    ListItem_6 = ListView2.Items.Add("DN 700")
                    ListItem_6 = ListView2.Items.Add("DN 800")
                    ListItem_6 = ListView2.Items.Add("DN 900")
                    ListItem_6 = ListView2.Items.Add("DN 1000")
                    ListItem_6 = ListView2.Items.Add("DN 1200")
                    ListItem_6 = ListView2.Items.Add("DN 1400")
                    ListItem_6 = ListView2.Items.Add("DN 1600")
                    ' DN 1800 at position 17 ends the list. It is the same list as Button5
                    ' fittings 0 to 6, so a given position names the same size in both families.
                    ListItem_6 = ListView2.Items.Add("DN 1800")

                    ListView2.Focus()
                    ListView2.Items(0).Selected = True
                End If

                ' Index 2 repeats index 1 with BROJ_LW1 set to 2 and the images taken from
                ' position 2. The eighteen sizes and the DN 80 default are unchanged.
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

                    Dim ListItem_6 As New ListViewItem

                    ListView2.Items.Clear()

                    ListItem_6 = ListView2.Items.Add("DN 80")
                    ListItem_6 = ListView2.Items.Add("DN 100")
                    ListItem_6 = ListView2.Items.Add("DN 125")
                    ListItem_6 = ListView2.Items.Add("DN 150")
                    ListItem_6 = ListView2.Items.Add("DN 200")
                    ListItem_6 = ListView2.Items.Add("DN 250")
                    ListItem_6 = ListView2.Items.Add("DN 300")
                    ListItem_6 = ListView2.Items.Add("DN 400")
                    ListItem_6 = ListView2.Items.Add("DN 500")
                    ListItem_6 = ListView2.Items.Add("DN 600")
                    ListItem_6 = ListView2.Items.Add("DN 700")
                    ListItem_6 = ListView2.Items.Add("DN 800")
                    ListItem_6 = ListView2.Items.Add("DN 900")
                    ListItem_6 = ListView2.Items.Add("DN 1000")
                    ListItem_6 = ListView2.Items.Add("DN 1200")
                    ListItem_6 = ListView2.Items.Add("DN 1400")
                    ListItem_6 = ListView2.Items.Add("DN 1600")
                    ListItem_6 = ListView2.Items.Add("DN 1800")

                    ListView2.Focus()
                    ListView2.Items(0).Selected = True
                End If

                ' Fittings 3 and 4 are the two in this family that enable RadioButton6.
                If ListView1.FocusedItem.Index = 3 Then
                    ' BROJ_LW1 becomes 3, and RadioButton6 is enabled below. This pairing holds
                    ' for fittings 3 and 4 only.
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

                    Dim ListItem_6 As New ListViewItem

                    ' Coming from a fitting with single sizes, Clear removes them before the pair
                    ' list is built. The resulting list is much longer, so positions well beyond
                    ' 17 become valid here.
                    ListView2.Items.Clear()

                    ' Pairs grouped by the first size, with each group in ascending order of the
                    ' second size and blank lines between groups. DN 80x40 is the default
                    ' selection.
                    ListItem_6 = ListView2.Items.Add("DN 80x40")
                    ListItem_6 = ListView2.Items.Add("DN 80x50")
                    ListItem_6 = ListView2.Items.Add("DN 80x80")

                    ' DN 100x40 is at position 3, right after the three DN 80 pairs. The blank
                    ' source lines between groups add no items.
                    ListItem_6 = ListView2.Items.Add("DN 100x40")
                    ListItem_6 = ListView2.Items.Add("DN 100x50")
                    ListItem_6 = ListView2.Items.Add("DN 100x80")
                    ListItem_6 = ListView2.Items.Add("DN 100x100")

                    ListItem_6 = ListView2.Items.Add("DN 125x40")
                    ListItem_6 = ListView2.Items.Add("DN 125x50")
                    ListItem_6 = ListView2.Items.Add("DN 125x80")
                    ListItem_6 = ListView2.Items.Add("DN 125x100")
                    ListItem_6 = ListView2.Items.Add("DN 125x125")

                    ' The DN 150 group has four pairs, so DN 150x40 is at position 12 and DN
                    ' 150x150 at position 15.
                    ListItem_6 = ListView2.Items.Add("DN 150x40")
                    ListItem_6 = ListView2.Items.Add("DN 150x80")
                    ListItem_6 = ListView2.Items.Add("DN 150x100")
                    ListItem_6 = ListView2.Items.Add("DN 150x150")

                    ListItem_6 = ListView2.Items.Add("DN 200x40")
                    ListItem_6 = ListView2.Items.Add("DN 200x50")
                    ListItem_6 = ListView2.Items.Add("DN 200x80")
                    ListItem_6 = ListView2.Items.Add("DN 200x100")
                    ListItem_6 = ListView2.Items.Add("DN 200x150")
                    ListItem_6 = ListView2.Items.Add("DN 200x200")

                    ListItem_6 = ListView2.Items.Add("DN 250x80")
                    ListItem_6 = ListView2.Items.Add("DN 250x100")
                    ListItem_6 = ListView2.Items.Add("DN 250x150")
                    ListItem_6 = ListView2.Items.Add("DN 250x200")
                    ListItem_6 = ListView2.Items.Add("DN 250x250")

                    ListItem_6 = ListView2.Items.Add("DN 300x80")
                    ListItem_6 = ListView2.Items.Add("DN 300x100")
                    ListItem_6 = ListView2.Items.Add("DN 300x150")
                    ListItem_6 = ListView2.Items.Add("DN 300x200")
                    ListItem_6 = ListView2.Items.Add("DN 300x250")
                    ListItem_6 = ListView2.Items.Add("DN 300x300")

                    ListItem_6 = ListView2.Items.Add("DN 400x80")
                    ListItem_6 = ListView2.Items.Add("DN 400x100")
                    ListItem_6 = ListView2.Items.Add("DN 400x150")
                    ListItem_6 = ListView2.Items.Add("DN 400x200")
                    ListItem_6 = ListView2.Items.Add("DN 400x250")
                    ListItem_6 = ListView2.Items.Add("DN 400x300")
                    ListItem_6 = ListView2.Items.Add("DN 400x400")

                    ' The DN 500 group holds positions 40 to 47: eight pairs from DN 500x80 to DN
                    ' 500x500.
                    ListItem_6 = ListView2.Items.Add("DN 500x80")
                    ListItem_6 = ListView2.Items.Add("DN 500x100")
                    ListItem_6 = ListView2.Items.Add("DN 500x150")
                    ListItem_6 = ListView2.Items.Add("DN 500x200")
                    ListItem_6 = ListView2.Items.Add("DN 500x250")
                    ListItem_6 = ListView2.Items.Add("DN 500x300")
                    ListItem_6 = ListView2.Items.Add("DN 500x400")
                    ListItem_6 = ListView2.Items.Add("DN 500x500")

                    ListItem_6 = ListView2.Items.Add("DN 600x80")
                    ListItem_6 = ListView2.Items.Add("DN 600x100")
                    ListItem_6 = ListView2.Items.Add("DN 600x150")
                    ListItem_6 = ListView2.Items.Add("DN 600x200")
                    ListItem_6 = ListView2.Items.Add("DN 600x300")
                    ListItem_6 = ListView2.Items.Add("DN 600x400")
                    ListItem_6 = ListView2.Items.Add("DN 600x500")
                    ListItem_6 = ListView2.Items.Add("DN 600x600")

                    ListItem_6 = ListView2.Items.Add("DN 700x100")
                    ListItem_6 = ListView2.Items.Add("DN 700x150")
                    ListItem_6 = ListView2.Items.Add("DN 700x200")
                    ListItem_6 = ListView2.Items.Add("DN 700x250")
                    ListItem_6 = ListView2.Items.Add("DN 700x300")
                    ListItem_6 = ListView2.Items.Add("DN 700x400")
                    ListItem_6 = ListView2.Items.Add("DN 700x500")
                    ListItem_6 = ListView2.Items.Add("DN 700x600")
                    ListItem_6 = ListView2.Items.Add("DN 700x700")

                    ListItem_6 = ListView2.Items.Add("DN 800x100")
                    ListItem_6 = ListView2.Items.Add("DN 800x150")
                    ListItem_6 = ListView2.Items.Add("DN 800x200")
                    ListItem_6 = ListView2.Items.Add("DN 800x250")
                    ListItem_6 = ListView2.Items.Add("DN 800x300")
                    ListItem_6 = ListView2.Items.Add("DN 800x400")
                    ListItem_6 = ListView2.Items.Add("DN 800x500")
                    ListItem_6 = ListView2.Items.Add("DN 800x600")
                    ListItem_6 = ListView2.Items.Add("DN 800x800")

                    ListItem_6 = ListView2.Items.Add("DN 900x100")
                    ListItem_6 = ListView2.Items.Add("DN 900x150")
                    ListItem_6 = ListView2.Items.Add("DN 900x200")
                    ListItem_6 = ListView2.Items.Add("DN 900x250")
                    ListItem_6 = ListView2.Items.Add("DN 900x300")
                    ListItem_6 = ListView2.Items.Add("DN 900x400")
                    ListItem_6 = ListView2.Items.Add("DN 900x500")
                    ListItem_6 = ListView2.Items.Add("DN 900x600")
                    ListItem_6 = ListView2.Items.Add("DN 900x900")

                    ' The DN 1000 pairs take positions 83 to 90. The blank line after DN 1000x400
                    ' adds no item, so DN 1000x600 follows directly at position 88.
                    ListItem_6 = ListView2.Items.Add("DN 1000x150")
                    ListItem_6 = ListView2.Items.Add("DN 1000x200")
                    ListItem_6 = ListView2.Items.Add("DN 1000x250")
                    ListItem_6 = ListView2.Items.Add("DN 1000x300")
                    ListItem_6 = ListView2.Items.Add("DN 1000x400")

                    ListItem_6 = ListView2.Items.Add("DN 1000x600")
                    ListItem_6 = ListView2.Items.Add("DN 1000x800")
                    ListItem_6 = ListView2.Items.Add("DN 1000x1000")

                    ListItem_6 = ListView2.Items.Add("DN 1200x200")
                    ListItem_6 = ListView2.Items.Add("DN 1200x250")
                    ListItem_6 = ListView2.Items.Add("DN 1200x300")
                    ListItem_6 = ListView2.Items.Add("DN 1200x400")
                    ListItem_6 = ListView2.Items.Add("DN 1200x600")
                    ListItem_6 = ListView2.Items.Add("DN 1200x1000")
                    ListItem_6 = ListView2.Items.Add("DN 1200x1200")

                    ListItem_6 = ListView2.Items.Add("DN 1400x400")
                    ListItem_6 = ListView2.Items.Add("DN 1400x600")
                    ListItem_6 = ListView2.Items.Add("DN 1400x1400")

                    ListItem_6 = ListView2.Items.Add("DN 1600x300")
                    ListItem_6 = ListView2.Items.Add("DN 1600x400")
                    ListItem_6 = ListView2.Items.Add("DN 1600x600")
                    ListItem_6 = ListView2.Items.Add("DN 1600x1000")
                    ' DN 1600x1600 is the last entry, at position 105. That gives 106 entries in
                    ' all, the longest list any branch in this handler builds.
                    ListItem_6 = ListView2.Items.Add("DN 1600x1600")

                    ListView2.Focus()
                    ListView2.Items(0).Selected = True
                End If

                If ListView1.FocusedItem.Index = 4 Then
                    ' BROJ_LW1 becomes 4. As with fitting 3, RadioButton6 is enabled, but this
                    ' fitting gets a much shorter pair list.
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

                    Dim ListItem_6 As New ListViewItem

                    ' Coming from fitting 3, Clear removes 106 entries. The new list has 27, so
                    ' every position from 27 upward disappears.
                    ListView2.Items.Clear()

                    ' Twenty-seven pairs from DN 80x80 to DN 400x400, where the second size never
                    ' exceeds the first. DN 150x125 is at index 6.
                    ListItem_6 = ListView2.Items.Add("DN 80x80")

                    ListItem_6 = ListView2.Items.Add("DN 100x80")
                    ListItem_6 = ListView2.Items.Add("DN 100x100")

                    ListItem_6 = ListView2.Items.Add("DN 125x125")

                    ListItem_6 = ListView2.Items.Add("DN 150x80")
                    ListItem_6 = ListView2.Items.Add("DN 150x100")
                    ListItem_6 = ListView2.Items.Add("DN 150x125")
                    ListItem_6 = ListView2.Items.Add("DN 150x150")

                    ListItem_6 = ListView2.Items.Add("DN 200x80")
                    ListItem_6 = ListView2.Items.Add("DN 200x100")
                    ListItem_6 = ListView2.Items.Add("DN 200x125")
                    ListItem_6 = ListView2.Items.Add("DN 200x150")
                    ListItem_6 = ListView2.Items.Add("DN 200x200")

                    ListItem_6 = ListView2.Items.Add("DN 250x80")
                    ListItem_6 = ListView2.Items.Add("DN 250x100")
                    ListItem_6 = ListView2.Items.Add("DN 250x150")
                    ListItem_6 = ListView2.Items.Add("DN 250x200")
                    ListItem_6 = ListView2.Items.Add("DN 250x250")

                    ListItem_6 = ListView2.Items.Add("DN 300x80")
                    ListItem_6 = ListView2.Items.Add("DN 300x100")
                    ListItem_6 = ListView2.Items.Add("DN 300x150")
                    ListItem_6 = ListView2.Items.Add("DN 300x200")
                    ListItem_6 = ListView2.Items.Add("DN 300x300")

                    ListItem_6 = ListView2.Items.Add("DN 400x150")
                    ListItem_6 = ListView2.Items.Add("DN 400x200")
                    ListItem_6 = ListView2.Items.Add("DN 400x300")
                    ' DN 400x400 ends the list at position 26.
                    ListItem_6 = ListView2.Items.Add("DN 400x400")

                    ListView2.Focus()
                    ListView2.Items(0).Selected = True
                End If

                ' Index 5 returns to the eighteen-size list and turns RadioButton6 off again.
                ' Moving from fitting 4 to fitting 5 therefore removes that option.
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

                    Dim ListItem_6 As New ListViewItem

                    ListView2.Items.Clear()

                    ListItem_6 = ListView2.Items.Add("DN 80")
                    ListItem_6 = ListView2.Items.Add("DN 100")
                    ListItem_6 = ListView2.Items.Add("DN 125")
                    ListItem_6 = ListView2.Items.Add("DN 150")
                    ListItem_6 = ListView2.Items.Add("DN 200")
                    ListItem_6 = ListView2.Items.Add("DN 250")
                    ListItem_6 = ListView2.Items.Add("DN 300")
                    ListItem_6 = ListView2.Items.Add("DN 400")
                    ListItem_6 = ListView2.Items.Add("DN 500")
                    ListItem_6 = ListView2.Items.Add("DN 600")
                    ListItem_6 = ListView2.Items.Add("DN 700")
                    ListItem_6 = ListView2.Items.Add("DN 800")
                    ListItem_6 = ListView2.Items.Add("DN 900")
                    ListItem_6 = ListView2.Items.Add("DN 1000")
                    ListItem_6 = ListView2.Items.Add("DN 1200")
                    ListItem_6 = ListView2.Items.Add("DN 1400")
                    ListItem_6 = ListView2.Items.Add("DN 1600")
                    ListItem_6 = ListView2.Items.Add("DN 1800")

                    ListView2.Focus()
                    ListView2.Items(0).Selected = True
                End If

                ' Index 6 sets BROJ_LW1 to 6 and takes the pictures from position 6. The size list
                ' and radio states match index 5.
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

                    Dim ListItem_6 As New ListViewItem

                    ListView2.Items.Clear()

                    ListItem_6 = ListView2.Items.Add("DN 80")
                    ListItem_6 = ListView2.Items.Add("DN 100")
                    ListItem_6 = ListView2.Items.Add("DN 125")
                    ListItem_6 = ListView2.Items.Add("DN 150")
                    ListItem_6 = ListView2.Items.Add("DN 200")
                    ListItem_6 = ListView2.Items.Add("DN 250")
                    ListItem_6 = ListView2.Items.Add("DN 300")
                    ListItem_6 = ListView2.Items.Add("DN 400")
                    ListItem_6 = ListView2.Items.Add("DN 500")
                    ListItem_6 = ListView2.Items.Add("DN 600")
                    ListItem_6 = ListView2.Items.Add("DN 700")
                    ListItem_6 = ListView2.Items.Add("DN 800")
                    ListItem_6 = ListView2.Items.Add("DN 900")
                    ListItem_6 = ListView2.Items.Add("DN 1000")
                    ListItem_6 = ListView2.Items.Add("DN 1200")
                    ListItem_6 = ListView2.Items.Add("DN 1400")
                    ListItem_6 = ListView2.Items.Add("DN 1600")
                    ListItem_6 = ListView2.Items.Add("DN 1800")

                    ListView2.Focus()
                    ListView2.Items(0).Selected = True
                End If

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

                    Dim ListItem_6 As New ListViewItem

                    ListView2.Items.Clear()

                    ListItem_6 = ListView2.Items.Add("DN 80")
                    ListItem_6 = ListView2.Items.Add("DN 100")
                    ListItem_6 = ListView2.Items.Add("DN 125")
                    ListItem_6 = ListView2.Items.Add("DN 150")
                    ListItem_6 = ListView2.Items.Add("DN 200")
                    ListItem_6 = ListView2.Items.Add("DN 250")
                    ListItem_6 = ListView2.Items.Add("DN 300")
                    ListItem_6 = ListView2.Items.Add("DN 400")
                    ListItem_6 = ListView2.Items.Add("DN 500")
                    ListItem_6 = ListView2.Items.Add("DN 600")
                    ListItem_6 = ListView2.Items.Add("DN 700")
                    ListItem_6 = ListView2.Items.Add("DN 800")
                    ListItem_6 = ListView2.Items.Add("DN 900")
                    ListItem_6 = ListView2.Items.Add("DN 1000")
                    ListItem_6 = ListView2.Items.Add("DN 1200")
                    ListItem_6 = ListView2.Items.Add("DN 1400")
                    ListItem_6 = ListView2.Items.Add("DN 1600")
                    ListItem_6 = ListView2.Items.Add("DN 1800")

                    ListView2.Focus()
                    ListView2.Items(0).Selected = True
                End If


                ' Index 8 is the last of the run from index 5 to 9 that shares the eighteen sizes.
                ' In each of them, only BROJ_LW1 and the image position change.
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

                    Dim ListItem_6 As New ListViewItem

                    ListView2.Items.Clear()

                    ListItem_6 = ListView2.Items.Add("DN 80")
                    ListItem_6 = ListView2.Items.Add("DN 100")
                    ListItem_6 = ListView2.Items.Add("DN 125")
                    ListItem_6 = ListView2.Items.Add("DN 150")
                    ListItem_6 = ListView2.Items.Add("DN 200")
                    ListItem_6 = ListView2.Items.Add("DN 250")
                    ListItem_6 = ListView2.Items.Add("DN 300")
                    ListItem_6 = ListView2.Items.Add("DN 400")
                    ListItem_6 = ListView2.Items.Add("DN 500")
                    ListItem_6 = ListView2.Items.Add("DN 600")
                    ListItem_6 = ListView2.Items.Add("DN 700")
                    ListItem_6 = ListView2.Items.Add("DN 800")
                    ListItem_6 = ListView2.Items.Add("DN 900")
                    ListItem_6 = ListView2.Items.Add("DN 1000")
                    ListItem_6 = ListView2.Items.Add("DN 1200")
                    ListItem_6 = ListView2.Items.Add("DN 1400")
                    ListItem_6 = ListView2.Items.Add("DN 1600")
                    ListItem_6 = ListView2.Items.Add("DN 1800")

                    ListView2.Focus()
                    ListView2.Items(0).Selected = True
                End If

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

                    Dim ListItem_6 As New ListViewItem

                    ListView2.Items.Clear()

                    ListItem_6 = ListView2.Items.Add("DN 80")
                    ListItem_6 = ListView2.Items.Add("DN 100")
                    ListItem_6 = ListView2.Items.Add("DN 125")
                    ListItem_6 = ListView2.Items.Add("DN 150")
                    ListItem_6 = ListView2.Items.Add("DN 200")
                    ListItem_6 = ListView2.Items.Add("DN 250")
                    ListItem_6 = ListView2.Items.Add("DN 300")
                    ListItem_6 = ListView2.Items.Add("DN 400")
                    ListItem_6 = ListView2.Items.Add("DN 500")
                    ListItem_6 = ListView2.Items.Add("DN 600")
                    ListItem_6 = ListView2.Items.Add("DN 700")
                    ListItem_6 = ListView2.Items.Add("DN 800")
                    ListItem_6 = ListView2.Items.Add("DN 900")
                    ListItem_6 = ListView2.Items.Add("DN 1000")
                    ListItem_6 = ListView2.Items.Add("DN 1200")
                    ListItem_6 = ListView2.Items.Add("DN 1400")
                    ListItem_6 = ListView2.Items.Add("DN 1600")
                    ListItem_6 = ListView2.Items.Add("DN 1800")

                    ListView2.Focus()
                    ListView2.Items(0).Selected = True
                End If

                If ListView1.FocusedItem.Index = 10 Then
                    ' BROJ_LW1 becomes 10. This fitting switches ListView2 back to size pairs
                    ' while keeping RadioButton6 disabled.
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

                    Dim ListItem_6 As New ListViewItem

                    ListView2.Items.Clear()

                    ' Seventeen pairs from DN 400x250 to DN 1800x1600. This is the only Button6
                    ' list whose first entry is above DN 80, so the default selection here is DN
                    ' 400x250.
                    ListItem_6 = ListView2.Items.Add("DN 400x250")
                    ListItem_6 = ListView2.Items.Add("DN 400x300")
                    ListItem_6 = ListView2.Items.Add("DN 500x400")
                    ListItem_6 = ListView2.Items.Add("DN 600x400")
                    ListItem_6 = ListView2.Items.Add("DN 600x500")
                    ListItem_6 = ListView2.Items.Add("DN 700x500")
                    ListItem_6 = ListView2.Items.Add("DN 700x600")
                    ListItem_6 = ListView2.Items.Add("DN 800x600")
                    ListItem_6 = ListView2.Items.Add("DN 800x700")
                    ListItem_6 = ListView2.Items.Add("DN 900x700")
                    ListItem_6 = ListView2.Items.Add("DN 900x800")
                    ListItem_6 = ListView2.Items.Add("DN 1000x800")
                    ListItem_6 = ListView2.Items.Add("DN 1000x900")
                    ListItem_6 = ListView2.Items.Add("DN 1200x1000")
                    ListItem_6 = ListView2.Items.Add("DN 1400x1200")
                    ListItem_6 = ListView2.Items.Add("DN 1600x1400")
                    ' DN 1800x1600 at position 16 is the last entry. DN 400x250 to DN 1400x1200,
                    ' at positions 0 to 14, match positions 23 to 37 of the Button5 fitting 7
                    ' list, offset by 23.
                    ListItem_6 = ListView2.Items.Add("DN 1800x1600")

                    ListView2.Focus()
                    ListView2.Items(0).Selected = True
                End If

                ' Index 11 sets BROJ_LW1 to 11 and goes back to single sizes with the plain radio
                ' states.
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

                    Dim ListItem_6 As New ListViewItem

                    ListView2.Items.Clear()

                    ' Fifteen sizes from DN 80 to DN 1200.
                    ListItem_6 = ListView2.Items.Add("DN 80")
                    ListItem_6 = ListView2.Items.Add("DN 100")
                    ListItem_6 = ListView2.Items.Add("DN 125")
                    ListItem_6 = ListView2.Items.Add("DN 150")
                    ListItem_6 = ListView2.Items.Add("DN 200")
                    ListItem_6 = ListView2.Items.Add("DN 250")
                    ListItem_6 = ListView2.Items.Add("DN 300")
                    ListItem_6 = ListView2.Items.Add("DN 400")
                    ListItem_6 = ListView2.Items.Add("DN 500")
                    ListItem_6 = ListView2.Items.Add("DN 600")
                    ListItem_6 = ListView2.Items.Add("DN 700")
                    ListItem_6 = ListView2.Items.Add("DN 800")
                    ListItem_6 = ListView2.Items.Add("DN 900")
                    ListItem_6 = ListView2.Items.Add("DN 1000")
                    ' DN 1200 at position 14 ends the list. These are the same fifteen sizes as
                    ' Button5 fittings 8 and 9.
                    ListItem_6 = ListView2.Items.Add("DN 1200")

                    ListView2.Focus()
                    ListView2.Items(0).Selected = True
                End If

                ' Fitting 12 is the highest index handled in any family. A focused index above it
                ' runs no branch here.
                If ListView1.FocusedItem.Index = 12 Then
                    ' 12 is the largest value that BROJ_LW1 receives anywhere in this handler.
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

                    Dim ListItem_6 As New ListViewItem

                    ListView2.Items.Clear()

                    ' Seventeen sizes from DN 80 to DN 1600, one short of the index 1 list.
                    ' Positions 0 to 16 match that list.
                    ListItem_6 = ListView2.Items.Add("DN 80")
                    ListItem_6 = ListView2.Items.Add("DN 100")
                    ListItem_6 = ListView2.Items.Add("DN 125")
                    ListItem_6 = ListView2.Items.Add("DN 150")
                    ListItem_6 = ListView2.Items.Add("DN 200")
                    ListItem_6 = ListView2.Items.Add("DN 250")
                    ListItem_6 = ListView2.Items.Add("DN 300")
                    ListItem_6 = ListView2.Items.Add("DN 400")
                    ListItem_6 = ListView2.Items.Add("DN 500")
                    ListItem_6 = ListView2.Items.Add("DN 600")
                    ListItem_6 = ListView2.Items.Add("DN 700")
                    ListItem_6 = ListView2.Items.Add("DN 800")
                    ListItem_6 = ListView2.Items.Add("DN 900")
                    ListItem_6 = ListView2.Items.Add("DN 1000")
                    ListItem_6 = ListView2.Items.Add("DN 1200")
                    ListItem_6 = ListView2.Items.Add("DN 1400")
                    ' DN 1600 at position 16 ends the list.
                    ListItem_6 = ListView2.Items.Add("DN 1600")

                    ListView2.Focus()
                    ' This is the last selection made in the handler. After the Button6 block
                    ' ends, only rotiraj_boks remains, and when this branch matched it runs with
                    ' ListView2 already rebuilt and DN 80 selected.
                    ListView2.Items(0).Selected = True
                End If

            End If


            ' Runs once after all family blocks whenever a selection exists, even when no branch
            ' matched the focused index, and after ListView2 has already been refilled.
            rotiraj_boks()

        End If
    End Sub

End Class
