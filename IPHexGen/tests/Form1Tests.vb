''' <summary>
''' Runs Form1 as the program does. Under Mono each dialog and message box is a form of its own,
''' so a timer answers it while the step waits.
''' </summary>
Public Class Form1Tests

    Private Shared ReadOnly Boxes As String() = {"txtMGV_IP1", "txtMGV_IP2", "txtMGV_IP3", "txtMGV_IP4",
        "txtSNM1", "txtSNM2", "txtSNM3", "txtSNM4", "txtROU_IP1", "txtROU_IP2", "txtROU_IP3", "txtROU_IP4"}
    Private Const Hidden As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance

    ''' <summary>
    ''' Runs the step and answers each dialog that opens, in turn, with OK (True) or Cancel (False or none left); a folder
    ''' browser is given the folder first. Returns each message box's text and each other dialog's title.
    ''' </summary>
    Private Shared Function Answer(ByVal [step] As Action, ByVal folder As String, ByVal ParamArray ok As Boolean()) As List(Of String)
        ' Each entry is a message box's text or a dialog's title, in the order the dialogs opened;
        ' the index of an entry picks which `ok` flag answers that dialog.
        Dim seen As New List(Of String)
        Dim answered As New HashSet(Of Form)
        ' The Tick handler runs on the UI thread, so it fires while a modal dialog's loop blocks
        ' the step.
        Using timer As New Timer With {.Interval = 50}
            AddHandler timer.Tick,
                Sub()
                    ' Only modal forms not yet answered pass, because answered.Add is False for a
                    ' form seen before. ToArray takes a copy first, since clicking a button closes
                    ' forms and changes OpenForms.
                    For Each dialog In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal AndAlso answered.Add(f)).ToArray()
                        ' Reads the private msgbox_text field by reflection; forms without it are
                        ' recorded by their Text.
                        Dim message = dialog.GetType().GetField("msgbox_text", Hidden)
                        Dim owner = dialog.GetType().GetField("owner", Hidden)?.GetValue(dialog)
                        seen.Add(If(message Is Nothing, dialog.Text, message.GetValue(dialog)))
                        ' The path is set before the click, so OK hands this folder back to the
                        ' caller.
                        If TypeOf owner Is FolderBrowserDialog Then CType(owner, FolderBrowserDialog).SelectedPath = folder
                        ' Past the end of `ok`, ElementAtOrDefault gives False, so every extra
                        ' dialog gets Cancel.
                        CType(If(ok.ElementAtOrDefault(seen.Count - 1), dialog.AcceptButton, dialog.CancelButton), IButtonControl).PerformClick()
                    Next
                End Sub
            timer.Start()
            [step]()
        End Using
        Return seen
    End Function

    Private Shared Function Generate(ByVal octets As String, ByVal folder As String, ByVal ParamArray ok As Boolean()) As List(Of String)
        Dim form As New Form1
        form.Show()
        Dim values = octets.Split("."c)
        ' The twelve dotted values fill Boxes in order: four IP octets, four mask octets, four
        ' router octets.
        For i = 0 To 11
            form.Controls(Boxes(i)).Text = values(i)
        Next
        Environment.CurrentDirectory = folder
        Dim seen = Answer(Sub() CType(form.Controls("Button1"), Button).PerformClick(), folder, ok)
        form.Close()
        Return seen
    End Function

    Private Shared Function NewFolder() As String
        ' A random name gives each call a new empty folder, which the file checks depend on.
        Return Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
    End Function

    <Fact>
    Public Sub Program_opens_Form1_with_the_defaults()
        Dim shown As Form1 = Nothing
        Dim values As String = Nothing
        Using timer As New Timer With {.Interval = 50}
            AddHandler timer.Tick,
                Sub()
                    ' Keeps the first Form1 found, so it is still held after it closes.
                    shown = If(shown, Application.OpenForms.OfType(Of Form1)().FirstOrDefault())
                    ' The values guard lets Close run only once, even if more ticks arrive.
                    If shown Is Nothing OrElse values IsNot Nothing Then Return
                    values = String.Join(".", Boxes.Select(Function(b) shown.Controls(b).Text))
                    shown.Close()
                End Sub
            timer.Start()
            ' Invoke returns only after the program's form has been closed by the timer.
            GetType(Form1).Assembly.EntryPoint.Invoke(Nothing, {New String() {}})
        End Using
        Assert.Equal("Create Intel HEX file", shown.Text)
        Assert.Equal("10.0.0.200.255.255.255.0.10.0.0.1", values)
    End Sub

    <Fact>
    Public Sub Each_octet_box_takes_0_to_255_and_keeps_the_focus_otherwise()
        Dim form As New Form1
        form.Show()
        Dim button = form.Controls("Button1")
        For Each name In Boxes
            Dim box = form.Controls(name)
            ' Empty, non-numeric, above and below range, then both bounds.
            For Each value In {"", "a", "256", "-1", "0", "255"}
                form.ActiveControl = box
                box.Text = value
                ' Moving focus to the button validates the box. A bad value shows a message box,
                ' which gets OK, and the focus stays on the box.
                Dim seen = Answer(Sub() form.ActiveControl = button, Nothing, True)
                Dim passes = value = "0" OrElse value = "255"
                Assert.Equal(If(passes, {}, {"Enter a value between 0 and 255"}), seen)
                Assert.Same(If(passes, button, box), form.ActiveControl)
            Next
        Next
        form.Close()
    End Sub

    <Fact>
    Public Sub Generate_saves_EEPROM_hex_in_the_chosen_folder()
        Dim folder = NewFolder()
        Assert.Equal({"Browse For Folder", "Save As"}, Generate("10.0.0.200.255.255.255.0.10.0.0.1", folder, True, True))
        ' The first line is an Intel HEX data record with 16 bytes at address 0: the 12 octets,
        ' four FF fill bytes, then the checksum. The byte sum 2022 is 0x7E6, and 0x100 - 0xE6 =
        ' 0x1A. The second line is the end-of-file record.
        Assert.Equal({":100000000A0000C8FFFFFF000A000001FFFFFFFF1A", ":00000001FF"}, File.ReadAllLines(Path.Combine(folder, "EEPROM.hex")))

        ' One-digit octets are padded to two, and a byte sum of 0 gives the checksum 00.
        folder = NewFolder()
        ' Here the byte sum is 2048 = 0x800, whose low byte is 0.
        Generate("1.2.3.4.255.255.255.0.5.6.7.219", folder, True, True)
        Assert.Equal(":1000000001020304FFFFFF00050607DBFFFFFFFF00", File.ReadAllLines(Path.Combine(folder, "EEPROM.hex"))(0))
    End Sub

    <Fact>
    Public Sub Cancel_in_either_dialog_writes_nothing()
        Dim folder = NewFolder()
        ' Cancelling the folder browser means Save As never opens.
        Assert.Equal({"Browse For Folder"}, Generate("10.0.0.200.255.255.255.0.10.0.0.1", folder, False))
        Assert.Equal({"Browse For Folder", "Save As"}, Generate("10.0.0.200.255.255.255.0.10.0.0.1", folder, True, False))
        ' Both runs share this folder, so it stays empty only if neither run wrote a file.
        Assert.Empty(Directory.GetFiles(folder))
    End Sub

End Class
