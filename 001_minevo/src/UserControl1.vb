Imports System
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Teigha.Colors
Imports Bricscad.Colors
Imports Teigha.GraphicsInterface
Imports Bricscad.GraphicsInterface
Imports System.Math
Imports Microsoft.VisualBasic

Partial Public Class UserControl1
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Palette of tool buttons. Each Click handler cancels whatever command is running and queues
    ''' one plug-in command by name. Each button's MouseMove handler writes that tool's description
    ''' into Label1.
    ''' </summary>
    Friend WithEvents ImageList2 As System.Windows.Forms.ImageList
    Friend WithEvents Label9 As System.Windows.Forms.Label
    ''' <summary>
    ''' RadioButton4 is wired to two handlers below: RadioButton1_CheckedChanged reacts to its check
    ''' state, and GroupBox4_MouseMove reacts to pointer movement over it.
    ''' </summary>
    Friend WithEvents RadioButton4 As System.Windows.Forms.RadioButton
    ''' <summary>
    ''' WithEvents is what lets the Handles clauses on Button73_Click and Button73_MouseMove bind to
    ''' this field. Without it those Handles clauses would not compile.
    ''' </summary>
    Friend WithEvents Button73 As System.Windows.Forms.Button
    Friend WithEvents Button74 As System.Windows.Forms.Button
    ''' <summary>
    ''' The Click handlers for these two menu items are at the end of the class. They queue ESSGASIK
    ''' and ESSPALIK.
    ''' </summary>
    Friend WithEvents PaligasiKanalToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PrikaziKanalToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Button75 queues PO2, Button76 queues ESSGT3D and Button77 queues PO1. For each of them
    ''' Label1 shows only the command name after the "Alat: " prefix.
    ''' </summary>
    Friend WithEvents Button75 As System.Windows.Forms.Button
    Friend WithEvents Button76 As System.Windows.Forms.Button
    Friend WithEvents Button77 As System.Windows.Forms.Button

    Private Sub UserControl1_Load(sender As Object, e As System.EventArgs) Handles Me.Load

    End Sub

    ''' <summary>
    ''' InitializeComponent creates the child controls and stores them in the WithEvents fields.
    ''' Assigning to such a field is what attaches the Handles-clause handlers of this class.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Checked is not tested here, so this runs both when RadioButton1 becomes checked and when it
    ''' is cleared. With this option only NumericUpDown3 can be edited. RadioButton4 (Cvor, a round
    ''' manhole as crtanje_kanala.vb reads it) takes the same.
    ''' </summary>
    Private Sub RadioButton1_CheckedChanged(sender As Object, e As System.EventArgs) Handles RadioButton1.CheckedChanged, RadioButton4.CheckedChanged
        ' Focus goes back to the main CAD window so that typed input reaches the command line, not
        ' the radio button.
        SetFocus(Application.MainWindow.Handle)
        ' Both radio handlers enable NumericUpDown3, so it can be edited whichever of them fired
        ' last. Only NumericUpDown4 differs between the two options.
        NumericUpDown3.Enabled = True
        ' Disabling only blocks editing: the value NumericUpDown4 held stays in place and can be
        ' seen again when RadioButton2's handler enables it.
        NumericUpDown4.Enabled = False
    End Sub

    ''' <summary>
    ''' Like RadioButton1's handler, this also runs when the button is cleared. With this option
    ''' both numeric inputs can be edited.
    ''' </summary>
    Private Sub RadioButton2_CheckedChanged(sender As Object, e As System.EventArgs) Handles RadioButton2.CheckedChanged
        SetFocus(Application.MainWindow.Handle)
        NumericUpDown3.Enabled = True
        ' NumericUpDown4 is turned back on here, and it still shows whatever value it had while it
        ' was disabled.
        NumericUpDown4.Enabled = True
    End Sub

    ''' <summary>
    ''' Every Click handler below follows this pattern: return focus, cancel, queue the command.
    ''' </summary>
    Private Sub Button20_Click(sender As System.Object, e As System.EventArgs) Handles Button20.Click
        ' Focus is returned before the strings are queued. When the command's first prompt
        ' appears, keystrokes therefore already go to the main window rather than to this palette.
        SetFocus(Application.MainWindow.Handle)
        ' The command is sent to whichever drawing is active at the moment of the click.
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        ' Two Escape characters cancel an active command, and also a command nested inside it. The
        ' new command then starts from an empty prompt instead of being read as input to the old
        ' one.
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' The trailing space acts as Enter and submits the command name; without it the name would
        ' wait at the prompt. The last False keeps the command from being echoed on the command
        ' line.
        adoc.SendStringToExecute("ESSPOSTAVKE ", True, False, False)
    End Sub

    Private Sub Button20_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button20.MouseMove
        ' alat_int is a one-shot latch. It is set to 1 when the pointer moves over the bare
        ' control or a group box, and cleared here after the first write. MouseMove fires on every
        ' pixel of movement, so the label is written only once per entry. A button's text replaces
        ' the previous one only after the pointer has passed over one of those areas in between.
        If alat_int = 1 Then
            ' Visibility is changed only when public_show_alat is 0. In every other case the text
            ' is still written, but the label stays as it was.
            If public_show_alat = 0 Then Label1.Visible = True
            ' The description is written first and the latch is cleared after it. Both steps run
            ' in one call on the UI thread, so no other MouseMove handler can run between them.
            Label1.Text = "Alat: Postavke aplikacije"
            alat_int = 0
        End If
    End Sub

    Private Sub UserControl1_MouseHover(sender As Object, e As System.EventArgs) Handles Me.MouseHover

    End Sub

    ' Leaving the palette, and ticking CheckBox6 (Tekst, read nowhere), give the focus back to the drawing.
    Private Sub UserControl1_MouseLeave(sender As Object, e As System.EventArgs) Handles Me.MouseLeave, CheckBox6.CheckedChanged
        ' CheckedChanged fires when the box is cleared as well as when it is ticked, so either
        ' change hands focus back. WinForms also raises MouseLeave on the control when the pointer
        ' passes from its bare surface onto a child control. Entering a button from empty space
        ' therefore also returns focus.
        SetFocus(Application.MainWindow.Handle)
    End Sub

    ''' <summary>
    ''' Moving over the control's own surface re-arms the latch. It also hides the description and
    ''' the two buttons below.
    ''' </summary>
    Private Sub UserControl1_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        ' alat_int is set again on every pixel of movement over the bare surface. The button
        ' handlers only compare it with 1, so any other value counts as already used.
        alat_int = 1
        ' Hiding the label here makes the description vanish when the pointer leaves a button for
        ' empty space. The text itself is kept and is only replaced on the next entry. Example:
        ' with public_show_alat at 1, this line hides the label and the button handlers never show
        ' it again, so the text changes without ever being seen.
        Label1.Visible = False
        ' These two buttons are hidden whenever the pointer moves over the bare control. The group
        ' box handlers do not hide them.
        Button49.Visible = False
        ' ListView1_SelectedIndexChanged is the only handler in this class that shows these two
        ' buttons again, and only when a row is picked.
        Button57.Visible = False
    End Sub

    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' IzradiKanalToolStripMenuItem_Click queues the same ESSKANAL string, so this button and
        ' the list menu start the same command.
        adoc.SendStringToExecute("ESSKANAL ", True, False, False)
    End Sub

    Private Sub Button1_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button1.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            ' Every description begins with "Alat: ", so only the part after the prefix tells the
            ' buttons apart.
            Label1.Text = "Alat: Crtaj kanal"
            alat_int = 0
        End If
    End Sub

    Private Sub Button2_Click(sender As System.Object, e As System.EventArgs) Handles Button2.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' The command name is sent as typed text. It has to match a command name known to the CAD
        ' host, apart from letter case. A wrong name would only bring an unknown-command message
        ' on the command line, not an exception in this handler.
        adoc.SendStringToExecute("ESSINSRO ", True, False, False)
    End Sub

    Private Sub Button2_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button2.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            Label1.Text = "Alat: Ubaci revizijsko okno/racvu/koljeno"
            alat_int = 0
        End If
    End Sub

    Private Sub Button3_Click(sender As System.Object, e As System.EventArgs) Handles Button3.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' The string is only queued. This handler returns before ESSPROKNA starts, and its prompts
        ' appear after the click has finished.
        adoc.SendStringToExecute("ESSPROKNA ", True, False, False)
    End Sub

    Private Sub Button3_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button3.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            Label1.Text = "Alat: Preimenuj okna kanala"
            alat_int = 0
        End If
    End Sub

    Private Sub Button4_Click(sender As System.Object, e As System.EventArgs) Handles Button4.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' The Escape pair is queued first and ESSREKONEKT after it. Queued strings run in the
        ' order they were sent, so the cancel reaches the command line before the new name.
        adoc.SendStringToExecute("ESSREKONEKT ", True, False, False)
    End Sub

    Private Sub Button4_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button4.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            Label1.Text = "Alat: Preusmjeri kanal"
            alat_int = 0
        End If
    End Sub

    Private Sub Button5_Click(sender As System.Object, e As System.EventArgs) Handles Button5.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' ESSCIJEV here and ESSCIJEV1 on Button6 are two separate names. Each button starts only
        ' its own command.
        adoc.SendStringToExecute("ESSCIJEV ", True, False, False)
    End Sub

    Private Sub Button5_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button5.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            Label1.Text = "Alat: Crtaj sporednu cijev iz okna"
            alat_int = 0
        End If
    End Sub

    Private Sub Button6_Click(sender As System.Object, e As System.EventArgs) Handles Button6.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' Only the trailing 1 sets this name apart from Button5's ESSCIJEV. Both buttons take the
        ' same cancel-then-queue path.
        adoc.SendStringToExecute("ESSCIJEV1 ", True, False, False)
    End Sub

    Private Sub Button6_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button6.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            Label1.Text = "Alat: Crtaj sporednu cijev pomocu dvije tocke"
            alat_int = 0
        End If
    End Sub

    Private Sub Button7_Click(sender As System.Object, e As System.EventArgs) Handles Button7.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' Button53 queues ESSTEKSTOIC2, a separate name that ends in 2. Changing one of the two
        ' strings does not affect the other button.
        adoc.SendStringToExecute("ESSTEKSTOIC ", True, False, False)
    End Sub

    Private Sub Button7_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button7.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            Label1.Text = "Alat: Ispisi tekst cijevi ili okna"
            alat_int = 0
        End If
    End Sub

    Private Sub Button8_Click(sender As System.Object, e As System.EventArgs) Handles Button8.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' ESSTEKST is also the start of ESSTEKSTOIC and ESSTEKSTOIC2. The trailing space ends the
        ' name here, so the host reads exactly ESSTEKST and not one of the longer names.
        adoc.SendStringToExecute("ESSTEKST ", True, False, False)
    End Sub

    Private Sub Button8_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button8.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            Label1.Text = "Alat: Ispisi tekst kote poklopca  i nivilete"
            alat_int = 0
        End If
    End Sub

    Private Sub Button9_Click(sender As System.Object, e As System.EventArgs) Handles Button9.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' ESSSPEC is also the start of ESSSPECMAT (Button19) and ESSSPECKOTA (Button29). Each of
        ' the three buttons sends its full name followed by the space.
        adoc.SendStringToExecute("ESSSPEC ", True, False, False)
    End Sub

    Private Sub Button9_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button9.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            Label1.Text = "Alat: Postavke okna ili cijevi"
            alat_int = 0
        End If
    End Sub

    Private Sub Button10_Click(sender As System.Object, e As System.EventArgs) Handles Button10.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' Button26 queues ESSMICANJEKOTA, whose name begins with this one. The space after
        ' ESSMICANJE keeps the two apart on the command line.
        adoc.SendStringToExecute("ESSMICANJE ", True, False, False)
    End Sub

    Private Sub Button10_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button10.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            Label1.Text = "Alat: Pomakni okno"
            alat_int = 0
        End If
    End Sub

    Private Sub Button11_Click(sender As System.Object, e As System.EventArgs) Handles Button11.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' ESSROT here and ESSROTKANAL on Button54 are different commands. Only the trailing space
        ' decides which of them the host reads.
        adoc.SendStringToExecute("ESSROT ", True, False, False)
    End Sub

    Private Sub Button11_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button11.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            Label1.Text = "Alat: Rotiraj okno ili tekst okna"
            alat_int = 0
        End If
    End Sub

    Private Sub Button12_Click(sender As System.Object, e As System.EventArgs) Handles Button12.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' ObrisiKanalToolStripMenuItem_Click queues this same string. The button and the list menu
        ' therefore start the same command, whether or not a row is picked.
        adoc.SendStringToExecute("ESSKANALBRIS ", True, False, False)
    End Sub

    Private Sub Button12_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button12.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            Label1.Text = "Alat: Obrisi kanal"
            alat_int = 0
        End If
    End Sub

    Private Sub Button13_Click(sender As System.Object, e As System.EventArgs) Handles Button13.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' Button13 and Button14 have their Click handlers next to each other, ahead of both
        ' MouseMove handlers. Order in the class does not matter, because each handler is bound by
        ' its Handles clause.
        adoc.SendStringToExecute("ESSBRISOKNA ", True, False, False)
    End Sub

    Private Sub Button14_Click(sender As System.Object, e As System.EventArgs) Handles Button14.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' Button56_Click sends this same ESSTABLICARO string. The two buttons do the same thing.
        adoc.SendStringToExecute("ESSTABLICARO ", True, False, False)
    End Sub

    Private Sub Button13_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button13.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            Label1.Text = "Alat: Obrisi okno ili tekst"
            alat_int = 0
        End If
    End Sub

    Private Sub Button14_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button14.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            ' The same text is written by Button56_MouseMove, so the label looks the same over
            ' either button.
            Label1.Text = "Alat: Ispisi tabelarni prikaz okna"
            alat_int = 0
        End If
    End Sub

    Private Sub Button15_Click(sender As System.Object, e As System.EventArgs) Handles Button15.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' ESSISKOP is queued like the others. Nothing in this handler reads the result or waits
        ' for the command to end.
        adoc.SendStringToExecute("ESSISKOP ", True, False, False)
    End Sub

    Private Sub Button15_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button15.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            Label1.Text = "Alat: Dokaznica zemljanih masa"
            alat_int = 0
        End If
    End Sub

    Private Sub Button16_Click(sender As System.Object, e As System.EventArgs) Handles Button16.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' ESSBOJA and Button17's ESSBOJASCIJEV share their first seven letters. The space after
        ' ESSBOJA keeps the host from reading the longer name.
        adoc.SendStringToExecute("ESSBOJA ", True, False, False)
    End Sub

    Private Sub Button16_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button16.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            Label1.Text = "Alat: Promijeni boju sloja"
            alat_int = 0
        End If
    End Sub

    Private Sub Button17_Click(sender As System.Object, e As System.EventArgs) Handles Button17.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' This is the longer of the two names that begin with ESSBOJA. Button16 sends the shorter
        ' one.
        adoc.SendStringToExecute("ESSBOJASCIJEV ", True, False, False)
    End Sub

    Private Sub Button17_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button17.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            Label1.Text = "Alat: Promijeni boju sporedne cijevi"
            alat_int = 0
        End If
    End Sub

    ''' <summary>
    ''' Unlike the other buttons, this one sends nothing to the command line. No Escape is sent, so
    ''' a command already running is not cancelled. The steps below run directly inside the click
    ''' handler.
    ''' </summary>
    Private Sub Button18_Click(sender As System.Object, e As System.EventArgs) Handles Button18.Click
        ' Screen.FromControl returns the monitor that holds the largest part of the palette.
        ' DeviceName has the form "\\.\DISPLAY2".
        Dim currentScreen As Screen = Screen.FromControl(mypalleteWD)
        ' When the palette straddles two monitors, the one holding the larger share of it wins.
        ' Dragging the palette just past the middle line therefore changes the name that is
        ' stored.
        Dim deviceName As String = currentScreen.DeviceName.ToString
        ' The value is stored per user under HKEY_CURRENT_USER and overwritten on every click. It
        ' is written before the visibility check, so it is saved even when the palette is hidden.
        ' SetValue creates the key if it does not exist yet.
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\ESSmonitor", "ESSmonitorESS", deviceName)

        SetFocus(Application.MainWindow.Handle)

        ' The calculation steps run only while the palette is visible. Otherwise the click only
        ' stores the monitor and returns focus.
        If mypalleteWD.Visible = True Then
            ' From here to the end of the Sub, a failing call is skipped and execution continues
            ' with the next line. This means UKLJUCI_ROLLOVER still runs when any step between
            ' GASI_ROLLOVER and it fails.
            On Error Resume Next
            ' PROVJERI_POSTAVKE_ESSCAD runs before GASI_ROLLOVER. Under On Error Resume Next, an
            ' error from either of them lets the next line run instead of leaving the Sub.
            PROVJERI_POSTAVKE_ESSCAD()
            GASI_ROLLOVER()
            ' Clears any error left by the two calls above. Errors raised by the later calls are
            ' not examined anywhere in this handler.
            Err.Number = 0
            ' Called in this order: Pocetne_postavke, then staticki_sub, then provjera_kanala_ESS,
            ' all between GASI_ROLLOVER and UKLJUCI_ROLLOVER.
            Pocetne_postavke()
            staticki_sub()
            provjera_kanala_ESS()
            UKLJUCI_ROLLOVER()
        End If
        ' Focus is passed to the main window a second time, so it ends there whatever the steps
        ' above did with it.
        SetFocus(Application.MainWindow.Handle)
    End Sub

    ''' <summary>
    ''' The description is written on hover. The click itself still stores the monitor even when the
    ''' palette is hidden and none of the steps run.
    ''' </summary>
    Private Sub Button18_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button18.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            Label1.Text = "Alat: Staticki proracun plasticnih cijevi"
            alat_int = 0
        End If
    End Sub

    Private Sub Button19_Click(sender As System.Object, e As System.EventArgs) Handles Button19.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' ESSSPECMAT is one of three names that begin with ESSSPEC. Button9 sends ESSSPEC and
        ' Button29 sends ESSSPECKOTA.
        adoc.SendStringToExecute("ESSSPECMAT ", True, False, False)
    End Sub

    Private Sub Button19_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button19.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            Label1.Text = "Alat: Izvjestaj materijala"
            alat_int = 0
        End If
    End Sub

    Private Sub Button25_Click(sender As System.Object, e As System.EventArgs) Handles Button25.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' IzradiProfilToolStripMenuItem_Click queues the same ESSUZDUZNI string, so the list menu
        ' and this button start the same command.
        adoc.SendStringToExecute("ESSUZDUZNI ", True, False, False)
    End Sub

    Private Sub Button25_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button25.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            Label1.Text = "Alat: Izradi uzduzni profil"
            alat_int = 0
        End If
    End Sub

    Private Sub Button26_Click(sender As System.Object, e As System.EventArgs) Handles Button26.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' This name is ESSMICANJE from Button10 with KOTA added. The host tells them apart only by
        ' the full text before the space.
        adoc.SendStringToExecute("ESSMICANJEKOTA ", True, False, False)
    End Sub

    Private Sub Button26_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button26.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            Label1.Text = "Alat: Pomakni visinsku kotu okna"
            alat_int = 0
        End If
    End Sub

    Private Sub Button27_Click(sender As System.Object, e As System.EventArgs) Handles Button27.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' Button28 sends the same name with a trailing 1. The two buttons start separate commands.
        adoc.SendStringToExecute("ESSRACKOTA ", True, False, False)
    End Sub

    Private Sub Button27_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button27.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            Label1.Text = "Alat: Pomakni nekoliko visinskih kota"
            alat_int = 0
        End If
    End Sub

    Private Sub Button28_Click(sender As System.Object, e As System.EventArgs) Handles Button28.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' Only the final 1 sets this string apart from Button27's ESSRACKOTA.
        adoc.SendStringToExecute("ESSRACKOTA1 ", True, False, False)
    End Sub

    Private Sub Button28_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button28.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            ' This description matches Button27's text with extra words at the end, so the label
            ' tells the two buttons apart.
            Label1.Text = "Alat: Pomakni nekoliko visinskih kota bez KD"
            alat_int = 0
        End If
    End Sub

    Private Sub Button29_Click(sender As System.Object, e As System.EventArgs) Handles Button29.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' ESSSPECKOTA is the third of the names beginning with ESSSPEC, alongside Button9 and
        ' Button19.
        adoc.SendStringToExecute("ESSSPECKOTA ", True, False, False)
    End Sub

    Private Sub Button29_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button29.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            Label1.Text = "Alat: Postavi visinsku kotu okna"
            alat_int = 0
        End If
    End Sub

    Private Sub Button30_Click(sender As System.Object, e As System.EventArgs) Handles Button30.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument

        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' The blank line above changes nothing. The handler follows the same cancel-then-queue
        ' order as the others.
        adoc.SendStringToExecute("ESSPOSPROF ", True, False, False)
    End Sub

    Private Sub Button30_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button30.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            Label1.Text = "Alat: Postavke uzduznog profila"
            alat_int = 0
        End If
    End Sub

    Private Sub Button31_Click(sender As System.Object, e As System.EventArgs) Handles Button31.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' ESSMICPROF and ESSBRISPROF on Button32 share the PROF ending. Each button queues only
        ' its own full name.
        adoc.SendStringToExecute("ESSMICPROF ", True, False, False)
    End Sub

    Private Sub Button31_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button31.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            Label1.Text = "Alat: Pomakni uzduzni profil"
            alat_int = 0
        End If
    End Sub

    Private Sub Button32_Click(sender As System.Object, e As System.EventArgs) Handles Button32.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' ObrisiProfilToolStripMenuItem_Click sends this same string, so the profile can be
        ' started from the button or from the list menu.
        adoc.SendStringToExecute("ESSBRISPROF ", True, False, False)
    End Sub

    Private Sub Button32_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button32.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            Label1.Text = "Alat: Obrisi uzduzni profil"
            alat_int = 0
        End If
    End Sub

    Private Sub GroupBox4_Enter(sender As System.Object, e As System.EventArgs) Handles GroupBox4.Enter

    End Sub

    ''' <summary>
    ''' Pointer movement over a group box re-arms the latch and hides the description. Without this,
    ''' buttons inside the group box would keep the first text written. Button49 and Button57 are
    ''' left as they are here.
    ''' </summary>
    Private Sub GroupBox4_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles GroupBox4.MouseMove, RadioButton4.MouseMove
        ' RadioButton4 shares this handler. Moving over it re-arms the latch and hides the
        ' description, just like empty space inside the group box.
        alat_int = 1
        Label1.Visible = False
    End Sub


    Private Sub GroupBox1_Enter(sender As System.Object, e As System.EventArgs) Handles GroupBox1.Enter, GroupBox2.Enter, GroupBox3.Enter

    End Sub

    ''' <summary>
    ''' Same latch reset as GroupBox4, for the buttons placed inside GroupBox1, 2, 3 and 8.
    ''' </summary>
    Private Sub GroupBox1_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles GroupBox1.MouseMove, GroupBox2.MouseMove, GroupBox3.MouseMove, GroupBox8.MouseMove
        ' Four group boxes share this handler. Leaving a button for empty space inside any of them
        ' lets the next button write its own text.
        alat_int = 1
        Label1.Visible = False
    End Sub

    Private Sub Button21_Click(sender As System.Object, e As System.EventArgs) Handles Button21.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' ESSCOPY is queued after the Escape pair, so any command running at the time of the click
        ' is cancelled first.
        adoc.SendStringToExecute("ESSCOPY ", True, False, False)
    End Sub

    Private Sub Button21_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button21.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            Label1.Text = "Alat: Kopiraj kanal"
            alat_int = 0
        End If
    End Sub

    Private Sub Button22_Click(sender As System.Object, e As System.EventArgs) Handles Button22.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' The long name is sent in one piece. The trailing space is the only separator, so the
        ' name itself holds no spaces.
        adoc.SendStringToExecute("ESSKORIGIRAJTROKUT ", True, False, False)
    End Sub

    Private Sub Button22_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button22.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            Label1.Text = "Alat: Korigiraj trokut"
            alat_int = 0
        End If
    End Sub

    Private Sub Button23_Click(sender As System.Object, e As System.EventArgs) Handles Button23.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' As with every queued name, the import runs later, when the command line picks the string
        ' up, and not inside this handler.
        adoc.SendStringToExecute("ESSUVOZ ", True, False, False)
    End Sub

    Private Sub Button23_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button23.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            Label1.Text = "Alat: Uvezi kanale iz crteza"
            alat_int = 0
        End If
    End Sub

    Private Sub Button24_Click(sender As System.Object, e As System.EventArgs) Handles Button24.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' ESSREGO is started the same way as the drawing commands. Like them, it is sent to the
        ' drawing that was active at the moment of the click.
        adoc.SendStringToExecute("ESSREGO ", True, False, False)
    End Sub

    Private Sub Button24_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button24.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            Label1.Text = "Alat: Registracija"
            alat_int = 0
        End If
    End Sub

    Private Sub Button33_Click(sender As System.Object, e As System.EventArgs) Handles Button33.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' Button33 to Button36 send ESSTRIANGU and ESSTRIANGU with TEKST, BLOK and PFM added.
        ' Button37 to Button40 send the same four forms built on ESSTRIANGP. Example: Button34
        ' pairs with Button38, and Button36 pairs with Button40.
        adoc.SendStringToExecute("ESSTRIANGU ", True, False, False)
    End Sub

    Private Sub Button33_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button33.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            Label1.Text = "Alat: Triangulacija uredenog terena iz tocaka"
            alat_int = 0
        End If
    End Sub

    Private Sub Button34_Click(sender As System.Object, e As System.EventArgs) Handles Button34.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' This is the TEKST form of ESSTRIANGU. Its counterpart on Button38 is ESSTRIANGPTEKST.
        adoc.SendStringToExecute("ESSTRIANGUTEKST ", True, False, False)
    End Sub

    Private Sub Button34_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button34.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            Label1.Text = "Alat: Triangulacija uredenog terena iz teksta"
            alat_int = 0
        End If
    End Sub

    Private Sub Button35_Click(sender As System.Object, e As System.EventArgs) Handles Button35.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' This is the BLOK form of ESSTRIANGU. Its counterpart on Button39 is ESSTRIANGPBLOK.
        adoc.SendStringToExecute("ESSTRIANGUBLOK ", True, False, False)
    End Sub

    Private Sub Button35_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button35.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            Label1.Text = "Alat: Triangulacija uredenog terena iz blokova"
            alat_int = 0
        End If
    End Sub

    Private Sub Button36_Click(sender As System.Object, e As System.EventArgs) Handles Button36.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' This is the PFM form of ESSTRIANGU. Its counterpart on Button40 is ESSTRIANGPPFM.
        adoc.SendStringToExecute("ESSTRIANGUPFM ", True, False, False)
    End Sub

    Private Sub Button36_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button36.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            Label1.Text = "Alat: Triangulacija uredenog terena iz polyface mesha"
            alat_int = 0
        End If
    End Sub

    Private Sub Button37_Click(sender As System.Object, e As System.EventArgs) Handles Button37.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' ESSTRIANGP is the base name of the second group of four. Button33 holds the base of the
        ' first group.
        adoc.SendStringToExecute("ESSTRIANGP ", True, False, False)
    End Sub

    Private Sub Button37_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button37.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            Label1.Text = "Alat: Triangulacija postojeceg terena iz tocaka"
            alat_int = 0
        End If
    End Sub

    Private Sub Button38_Click(sender As System.Object, e As System.EventArgs) Handles Button38.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' This is the TEKST form of the ESSTRIANGP group and pairs with Button34.
        adoc.SendStringToExecute("ESSTRIANGPTEKST ", True, False, False)
    End Sub

    Private Sub Button38_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button38.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            Label1.Text = "Alat: Triangulacija postojeceg terena iz teksta"
            alat_int = 0
        End If
    End Sub

    Private Sub Button39_Click(sender As System.Object, e As System.EventArgs) Handles Button39.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' This is the BLOK form of the ESSTRIANGP group and pairs with Button35.
        adoc.SendStringToExecute("ESSTRIANGPBLOK ", True, False, False)
    End Sub

    Private Sub Button39_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button39.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            Label1.Text = "Alat: Triangulacija postojeceg terena iz blokova"
            alat_int = 0
        End If
    End Sub

    Private Sub Button40_Click(sender As System.Object, e As System.EventArgs) Handles Button40.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' This is the PFM form of the ESSTRIANGP group and pairs with Button36.
        adoc.SendStringToExecute("ESSTRIANGPPFM ", True, False, False)
    End Sub

    Private Sub Button40_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button40.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            Label1.Text = "Alat: Triangulacija postojeceg terena iz polyface mesha"
            alat_int = 0
        End If
    End Sub

    Private Sub Button41_Click(sender As System.Object, e As System.EventArgs) Handles Button41.Click
        SetFocus(Application.MainWindow.Handle)
        ' No Escape is queued here. A command already running stays active while geoESS works on
        ' the drawing.
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        ' No command carries this routine, so it runs here, outside a command: the drawing is
        ' locked for the blocks it moves.
        Using lock As DocumentLock = adoc.LockDocument()
            ' End Using disposes the lock even when geoESS throws, so the drawing is unlocked on
            ' every way out of this block.
            Class_tri.geoESS()
        End Using
    End Sub

    Private Sub Button41_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button41.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            Label1.Text = "Alat: Visina bloka iz atributa"
            alat_int = 0
        End If
    End Sub

    Private Sub Button42_Click(sender As System.Object, e As System.EventArgs) Handles Button42.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' ESSPRIKAZIDTM, ESSSAKRIJDTM on Button43 and ESSOBRISIDTM on Button44 share the DTM
        ' ending. Each is queued on its own and none of them waits for another.
        adoc.SendStringToExecute("ESSPRIKAZIDTM ", True, False, False)
    End Sub

    Private Sub Button42_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button42.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            Label1.Text = "Alat: Prikazi digitalni model terena"
            alat_int = 0
        End If
    End Sub

    Private Sub Button43_Click(sender As System.Object, e As System.EventArgs) Handles Button43.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' This is the second of the three DTM names, between Button42 and Button44.
        adoc.SendStringToExecute("ESSSAKRIJDTM ", True, False, False)
    End Sub

    Private Sub Button43_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button43.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            Label1.Text = "Alat: Sakrij digitalni model terena"
            alat_int = 0
        End If
    End Sub

    Private Sub Button44_Click(sender As System.Object, e As System.EventArgs) Handles Button44.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' This is the third of the three DTM names. Like the others, it goes only to the drawing
        ' that is active at the time of the click.
        adoc.SendStringToExecute("ESSOBRISIDTM ", True, False, False)
    End Sub

    Private Sub Button44_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button44.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            Label1.Text = "Alat: Obrisi digitalni model terena"
            alat_int = 0
        End If
    End Sub

    Private Sub Button45_Click(sender As System.Object, e As System.EventArgs) Handles Button45.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' ESSGEOWMS is queued after the cancel like the other commands. This handler does no other
        ' work.
        adoc.SendStringToExecute("ESSGEOWMS ", True, False, False)
    End Sub

    Private Sub Button45_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button45.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            Label1.Text = "Alat: WMS podloga"
            alat_int = 0
        End If
    End Sub

    Private Sub Button46_Click(sender As System.Object, e As System.EventArgs) Handles Button46.Click
        SetFocus(Application.MainWindow.Handle)
        ' Nothing is cancelled or queued here. essgt_sub is called directly, so it runs at once
        ' inside the click handler, and the handler returns only when it does. Button76 instead
        ' queues ESSGT3D through the command line.
        essgt_sub()
    End Sub

    Private Sub Button46_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button46.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            ' The description is just the name ESSGT after the prefix. The click itself calls
            ' essgt_sub and sends nothing to the command line.
            Label1.Text = "Alat: ESSGT"
            alat_int = 0
        End If
    End Sub

    Private Sub Button47_Click(sender As System.Object, e As System.EventArgs) Handles Button47.Click
        SetFocus(Application.MainWindow.Handle)
        ' essgetatt_sub is called directly, like essgt_sub on Button46. No Escape is sent, so a
        ' running command is not cancelled.
        essgetatt_sub()
    End Sub

    Private Sub Button47_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button47.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            Label1.Text = "Alat: ESSGETATT"
            alat_int = 0
        End If
    End Sub

    Private Sub Button48_Click(sender As System.Object, e As System.EventArgs) Handles Button48.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' T7D is one of the queued names without the ESS prefix. The host treats it like any other
        ' typed command name.
        adoc.SendStringToExecute("T7D ", True, False, False)
    End Sub

    Private Sub Button48_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button48.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            Label1.Text = "Alat: T7D"
            alat_int = 0
        End If
    End Sub

    Private Sub Button49_Click(sender As System.Object, e As System.EventArgs) Handles Button49.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' Button49 is hidden whenever the pointer crosses the bare control. It becomes visible
        ' again only when a row in ListView1 is picked. ZumirajKanalToolStripMenuItem_Click queues
        ' the same string.
        adoc.SendStringToExecute("ESSZOOMK ", True, False, False)
    End Sub

    Private Sub Button49_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button49.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            Label1.Text = "Alat: Zumiraj na kanal"
            alat_int = 0
        End If
    End Sub

    Private Sub Button50_Click(sender As System.Object, e As System.EventArgs) Handles Button50.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' ESSILK is queued like the other commands. Nothing here touches ListView1 directly.
        adoc.SendStringToExecute("ESSILK ", True, False, False)
    End Sub

    Private Sub Button50_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button50.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            Label1.Text = "Alat: Osvjezi popis kanala"
            alat_int = 0
        End If
    End Sub

    Private Sub Button51_Click(sender As System.Object, e As System.EventArgs) Handles Button51.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' GUMB has no ESS prefix. It is still submitted by the trailing space like every other
        ' name.
        adoc.SendStringToExecute("GUMB ", True, False, False)
    End Sub

    Private Sub Button51_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button51.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            Label1.Text = "Alat: GUMB"
            alat_int = 0
        End If
    End Sub

    Private Sub Button52_Click(sender As System.Object, e As System.EventArgs) Handles Button52.Click
        SetFocus(Application.MainWindow.Handle)
        ' UPISterena_sub runs directly in the click handler, without the Escape pair. Button55's
        ' ispisterena_sub is called the same way.
        UPISterena_sub()
    End Sub

    Private Sub Button52_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button52.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            Label1.Text = "Alat: Upis tocaka terena"
            alat_int = 0
        End If
    End Sub

    Private Sub Button53_Click(sender As System.Object, e As System.EventArgs) Handles Button53.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' The trailing 2 is what tells this name apart from Button7's ESSTEKSTOIC.
        adoc.SendStringToExecute("ESSTEKSTOIC2 ", True, False, False)
    End Sub

    Private Sub Button53_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button53.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            Label1.Text = "Alat: Ispisi tekst vise cijevi"
            alat_int = 0
        End If
    End Sub

    Private Sub Button54_Click(sender As System.Object, e As System.EventArgs) Handles Button54.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' ESSROTKANAL begins with Button11's ESSROT. The trailing space makes sure the longer name
        ' is read in full.
        adoc.SendStringToExecute("ESSROTKANAL ", True, False, False)
    End Sub

    Private Sub Button54_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button54.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            Label1.Text = "Alat: Rotiraj kanal"
            alat_int = 0
        End If
    End Sub

    Private Sub Button55_Click(sender As System.Object, e As System.EventArgs) Handles Button55.Click
        SetFocus(Application.MainWindow.Handle)
        ' ispisterena_sub is called directly, so any prompts it raises appear while this click is
        ' still being handled.
        ispisterena_sub()
    End Sub

    Private Sub Button55_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button55.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            Label1.Text = "Alat: Ispis tocaka terena"
            alat_int = 0
        End If
    End Sub

    Private Sub Button56_Click(sender As System.Object, e As System.EventArgs) Handles Button56.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' This string and its description are the same as Button14's, so either button starts
        ' ESSTABLICARO.
        adoc.SendStringToExecute("ESSTABLICARO ", True, False, False)
    End Sub

    Private Sub Button56_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button56.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            Label1.Text = "Alat: Ispisi tabelarni prikaz okna"
            alat_int = 0
        End If
    End Sub

    Private Sub Button57_Click(sender As System.Object, e As System.EventArgs) Handles Button57.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' Button57 shows and hides together with Button49. ZumirajProfilToolStripMenuItem_Click
        ' queues the same ESSZOOMU string.
        adoc.SendStringToExecute("ESSZOOMU ", True, False, False)
    End Sub

    Private Sub Button57_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button57.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            Label1.Text = "Alat: Zumiraj na uzduzni profil"
            alat_int = 0
        End If
    End Sub

    Private Sub Button58_Click(sender As System.Object, e As System.EventArgs) Handles Button58.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' ESSPOP1 to ESSPOP6 are sent by Button58 to Button63 in order. Example: Button60 sends
        ' ESSPOP3.
        adoc.SendStringToExecute("ESSPOP1 ", True, False, False)
    End Sub

    Private Sub Button58_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button58.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            Label1.Text = "Alat: Crtaj instalaciju ili objekt kao polyliniju"
            alat_int = 0
        End If
    End Sub

    Private Sub Button59_Click(sender As System.Object, e As System.EventArgs) Handles Button59.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' This is the second of the ESSPOP names, on the button after Button58.
        adoc.SendStringToExecute("ESSPOP2 ", True, False, False)
    End Sub

    Private Sub Button59_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button59.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            Label1.Text = "Alat: Crtaj instalaciju ili objekt kao liniju"
            alat_int = 0
        End If
    End Sub

    Private Sub Button60_Click(sender As System.Object, e As System.EventArgs) Handles Button60.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' This is the third ESSPOP name. It follows the same cancel-then-queue steps.
        adoc.SendStringToExecute("ESSPOP3 ", True, False, False)
    End Sub

    Private Sub Button60_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button60.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            Label1.Text = "Alat: Konvertiraj instalaciju ili objekt u polyliniju"
            alat_int = 0
        End If
    End Sub

    Private Sub Button61_Click(sender As System.Object, e As System.EventArgs) Handles Button61.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' This is the fourth ESSPOP name, sent by Button61.
        adoc.SendStringToExecute("ESSPOP4 ", True, False, False)
    End Sub

    Private Sub Button61_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button61.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            Label1.Text = "Alat: Crtaj poprecni presjek"
            alat_int = 0
        End If
    End Sub

    Private Sub Button62_Click(sender As System.Object, e As System.EventArgs) Handles Button62.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' This is the fifth ESSPOP name, sent by Button62.
        adoc.SendStringToExecute("ESSPOP5 ", True, False, False)
    End Sub

    Private Sub Button62_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button62.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            Label1.Text = "Alat: Ispisi tekst poprecnog presjeka"
            alat_int = 0
        End If
    End Sub

    Private Sub Button63_Click(sender As System.Object, e As System.EventArgs) Handles Button63.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' This is the sixth and last ESSPOP name. No button sends a seventh.
        adoc.SendStringToExecute("ESSPOP6 ", True, False, False)
    End Sub

    Private Sub Button63_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button63.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            Label1.Text = "Alat: Ispisi oznaku poprecnog presjeka"
            alat_int = 0
        End If
    End Sub

    Private Sub Button64_Click(sender As System.Object, e As System.EventArgs) Handles Button64.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' Button64 sends ESSINSTU1 and Button65 sends ESSINSTU2. The numbers follow the button
        ' order.
        adoc.SendStringToExecute("ESSINSTU1 ", True, False, False)
    End Sub

    Private Sub Button64_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button64.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            Label1.Text = "Alat: Ucrtaj instalaciju u uzduzni profil"
            alat_int = 0
        End If
    End Sub

    Private Sub Button65_Click(sender As System.Object, e As System.EventArgs) Handles Button65.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' Only the trailing 2 sets this name apart from Button64's.
        adoc.SendStringToExecute("ESSINSTU2 ", True, False, False)
    End Sub

    Private Sub Button65_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button65.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            Label1.Text = "Alat: Ucrtaj krizanje cijevi u uzduzne profile"
            alat_int = 0
        End If
    End Sub

    Private Sub Button66_Click(sender As System.Object, e As System.EventArgs) Handles Button66.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' ESSPOLY and Button67's ESSBRISIPOLY share the POLY ending. Each button queues only its
        ' own name.
        adoc.SendStringToExecute("ESSPOLY ", True, False, False)
    End Sub

    Private Sub Button66_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button66.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            Label1.Text = "Alat: Crtaj zone"
            alat_int = 0
        End If
    End Sub

    Private Sub Button67_Click(sender As System.Object, e As System.EventArgs) Handles Button67.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' This name differs from Button66's by BRISI before POLY. It is started in the same way.
        adoc.SendStringToExecute("ESSBRISIPOLY ", True, False, False)
    End Sub

    Private Sub Button67_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button67.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            Label1.Text = "Alat: Obrisi zone"
            alat_int = 0
        End If
    End Sub

    Private Sub Button68_Click(sender As System.Object, e As System.EventArgs) Handles Button68.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' POVRSINE has no ESS prefix and is sent as plain text like the rest.
        adoc.SendStringToExecute("POVRSINE ", True, False, False)
    End Sub

    Private Sub Button68_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button68.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            Label1.Text = "Alat: Povrsine"
            alat_int = 0
        End If
    End Sub

    Private Sub Button69_Click(sender As System.Object, e As System.EventArgs) Handles Button69.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' H_OB_SAN, H_OB on Button70 and H_SAN on Button71 share the H_ prefix. The underscores
        ' are part of each name.
        adoc.SendStringToExecute("H_OB_SAN ", True, False, False)
    End Sub

    Private Sub Button69_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button69.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            Label1.Text = "Alat: Hidraulicki proracun mjesovite kanalizacije"
            alat_int = 0
        End If
    End Sub

    Private Sub Button70_Click(sender As System.Object, e As System.EventArgs) Handles Button70.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' H_OB is also how H_OB_SAN begins. The trailing space keeps the host from waiting for
        ' more letters.
        adoc.SendStringToExecute("H_OB ", True, False, False)
    End Sub

    Private Sub Button70_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button70.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            Label1.Text = "Alat: Hidraulicki proracun oborinske kanalizacije"
            alat_int = 0
        End If
    End Sub

    Private Sub Button71_Click(sender As System.Object, e As System.EventArgs) Handles Button71.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' This is the third H_ name. Like the others, it is queued after the Escape pair.
        adoc.SendStringToExecute("H_SAN ", True, False, False)
    End Sub

    Private Sub Button71_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button71.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            Label1.Text = "Alat: Hidraulicki proracun sanitarne kanalizacije"
            alat_int = 0
        End If
    End Sub

    Private Sub Button72_Click(sender As System.Object, e As System.EventArgs) Handles Button72.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' ESSVODA is queued to the active drawing. The handler does not wait for it to finish.
        adoc.SendStringToExecute("ESSVODA ", True, False, False)
    End Sub

    Private Sub Button72_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button72.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            Label1.Text = "Alat: Vodovod"
            alat_int = 0
        End If
    End Sub

    Private Sub Button73_Click(sender As System.Object, e As System.EventArgs) Handles Button73.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' The name ends at the space, so the command is read as exactly ESSEPANET.
        adoc.SendStringToExecute("ESSEPANET ", True, False, False)
    End Sub

    Private Sub Button73_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button73.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            Label1.Text = "Alat: Izvoz u EPANET"
            alat_int = 0
        End If
    End Sub

    Private Sub Button74_Click(sender As System.Object, e As System.EventArgs) Handles Button74.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' A single letter is the whole name here. The trailing space still submits it as a
        ' complete command line entry.
        adoc.SendStringToExecute("S ", True, False, False)
    End Sub

    Private Sub Button74_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button74.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            ' The description is the single command letter after the prefix.
            Label1.Text = "Alat: S"
            alat_int = 0
        End If
    End Sub

    Private Sub Button75_Click(sender As System.Object, e As System.EventArgs) Handles Button75.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' The button numbers do not follow the command numbers: Button75 sends PO2, while Button77
        ' sends PO1.
        adoc.SendStringToExecute("PO2 ", True, False, False)
    End Sub

    Private Sub Button75_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button75.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            Label1.Text = "Alat: PO2"
            alat_int = 0
        End If
    End Sub

    Private Sub Button76_Click(sender As System.Object, e As System.EventArgs) Handles Button76.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' This queued ESSGT3D sits apart from Button46, which calls essgt_sub directly instead of
        ' sending a command.
        adoc.SendStringToExecute("ESSGT3D ", True, False, False)
    End Sub

    Private Sub Button76_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button76.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            Label1.Text = "Alat: ESSGT3D"
            alat_int = 0
        End If
    End Sub

    Private Sub Button77_Click(sender As System.Object, e As System.EventArgs) Handles Button77.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' PO1 is sent from the last button in the class, two buttons after PO2.
        adoc.SendStringToExecute("PO1 ", True, False, False)
    End Sub

    Private Sub Button77_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Button77.MouseMove
        If alat_int = 1 Then
            If public_show_alat = 0 Then Label1.Visible = True
            Label1.Text = "Alat: PO1"
            alat_int = 0
        End If
    End Sub

    ''' <summary>
    ''' The channel picked in the list is the one ESSZOOMK, ESSZOOMU, ESSGASIK and ESSPALIK work on
    ''' when no USERS1 marker came with them. Picking a channel also shows its two zoom buttons.
    ''' </summary>
    Private Sub ListView1_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles ListView1.SelectedIndexChanged
        ' The event also fires when the selection is cleared, with Count at 0. This test skips
        ' that case, so the number picked last stays stored and the two buttons keep their current
        ' state.
        If ListView1.SelectedItems.Count > 0 Then
            ' Only the first of the picked rows is read, and only its Text, which is the first
            ' column. Any other picked rows are ignored.
            SELEKTIRANI_BR_KANALA_PUBLIC = ListView1.SelectedItems(0).Text
            ' The two buttons stay shown until the pointer next moves over the bare control
            ' surface. That hides them again, while the stored number stays set.
            Button49.Visible = True
            Button57.Visible = True
        End If
    End Sub

    ' The list's menu acts on the picked channel: with no row picked it does not open.
    Private Sub ContextMenuStrip1_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles ContextMenuStrip1.Opening
        ' When a row is picked, Cancel is set to False and the menu opens. By then
        ' ListView1_SelectedIndexChanged has already stored the channel number the menu commands
        ' use.
        e.Cancel = ListView1.SelectedItems.Count = 0
    End Sub

    Private Sub IzradiKanalToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles IzradiKanalToolStripMenuItem.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' This item queues the same string as Button1. It can only be clicked after the menu
        ' opened, which needs a picked row.
        adoc.SendStringToExecute("ESSKANAL ", True, False, False)
    End Sub

    Private Sub IzradiProfilToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles IzradiProfilToolStripMenuItem.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' This item queues the same ESSUZDUZNI string as Button25.
        adoc.SendStringToExecute("ESSUZDUZNI ", True, False, False)
    End Sub

    Private Sub ZumirajKanalToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ZumirajKanalToolStripMenuItem.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' This item queues the same string as Button49, without needing Button49 to be visible.
        adoc.SendStringToExecute("ESSZOOMK ", True, False, False)
    End Sub

    Private Sub ZumirajProfilToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ZumirajProfilToolStripMenuItem.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' This item queues the same string as Button57. It is reachable even while Button57 is
        ' hidden.
        adoc.SendStringToExecute("ESSZOOMU ", True, False, False)
    End Sub

    Private Sub ObrisiKanalToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ObrisiKanalToolStripMenuItem.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' This item queues the same ESSKANALBRIS string as Button12.
        adoc.SendStringToExecute("ESSKANALBRIS ", True, False, False)
    End Sub

    Private Sub ObrisiProfilToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ObrisiProfilToolStripMenuItem.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' This item queues the same ESSBRISPROF string as Button32.
        adoc.SendStringToExecute("ESSBRISPROF ", True, False, False)
    End Sub

    Private Sub PostavkeKanalaToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles PostavkeKanalaToolStripMenuItem.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' ESSOPKAN is queued only from this menu item. No button in the class sends it.
        adoc.SendStringToExecute("ESSOPKAN ", True, False, False)
    End Sub

    Private Sub PaligasiKanalToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles PaligasiKanalToolStripMenuItem.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' ESSGASIK is queued only from this menu item. The channel number stored by the list pick
        ' is already in place when it runs.
        adoc.SendStringToExecute("ESSGASIK ", True, False, False)
    End Sub

    Private Sub PrikaziKanalToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles PrikaziKanalToolStripMenuItem.Click
        SetFocus(Application.MainWindow.Handle)
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        adoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        ' ESSPALIK, like ESSGASIK, is reached only through the list menu and has no button of its
        ' own.
        adoc.SendStringToExecute("ESSPALIK ", True, False, False)
    End Sub
End Class
