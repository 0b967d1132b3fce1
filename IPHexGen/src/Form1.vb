''' <summary>
''' Collects three dotted addresses (a device IP, a subnet mask and a router IP) in twelve octet
''' text boxes and writes them to a one-line Intel HEX file. Form1_Load fills in defaults. Each
''' box's Validating handler holds focus until its text is a whole number from 0 to 255.
''' Button1_Click reads all twelve boxes and turns each into a two-digit hex byte with ZeroFill. It
''' appends padding and a checksum from CalcChecksum, then saves the record followed by an
''' end-of-file record. The click handler converts the box text with Hex without checking it again,
''' so it depends on that text already being digits only.
''' </summary>
Public Class Form1

    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        txtMGV_IP1.Text = 10
        txtMGV_IP2.Text = 0
        txtMGV_IP3.Text = 0
        txtMGV_IP4.Text = 200

        txtSNM1.Text = 255
        txtSNM2.Text = 255
        txtSNM3.Text = 255
        txtSNM4.Text = 0

        txtROU_IP1.Text = 10
        txtROU_IP2.Text = 0
        txtROU_IP3.Text = 0
        txtROU_IP4.Text = 1

    End Sub

    Private Sub txtMGV_IP1_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtMGV_IP1.Validating

        ' Order matters here. Like with "*[!0-9]*" is false for an empty string, so the length
        ' test is what catches empty input. OrElse also stops before the > 255 comparison for any
        ' text containing a non-digit, so only digit strings are ever converted to a number.
        ' Signs, spaces and decimal points all fail the pattern, while "0255" passes as 255.
        If (Len(txtMGV_IP1.Text) = 0 OrElse txtMGV_IP1.Text Like "*[!0-9]*" OrElse txtMGV_IP1.Text > 255 OrElse txtMGV_IP1.Text < 0) Then
            MsgBox("Enter a value between 0 and 255", vbCritical)
            ' Cancelling keeps focus in this box until the value passes. Every octet box uses the
            ' same rule.
            e.Cancel = True
        End If
    End Sub

    Private Sub txtMGV_IP2_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtMGV_IP2.Validating

        If (Len(txtMGV_IP2.Text) = 0 OrElse txtMGV_IP2.Text Like "*[!0-9]*" OrElse txtMGV_IP2.Text > 255 OrElse txtMGV_IP2.Text < 0) Then
            MsgBox("Enter a value between 0 and 255", vbCritical)
            e.Cancel = True
        End If
    End Sub

    Private Sub txtMGV_IP3_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtMGV_IP3.Validating

        If (Len(txtMGV_IP3.Text) = 0 OrElse txtMGV_IP3.Text Like "*[!0-9]*" OrElse txtMGV_IP3.Text > 255 OrElse txtMGV_IP3.Text < 0) Then
            MsgBox("Enter a value between 0 and 255", vbCritical)
            e.Cancel = True
        End If
    End Sub

    Private Sub txtMGV_IP4_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtMGV_IP4.Validating

        If (Len(txtMGV_IP4.Text) = 0 OrElse txtMGV_IP4.Text Like "*[!0-9]*" OrElse txtMGV_IP4.Text > 255 OrElse txtMGV_IP4.Text < 0) Then
            MsgBox("Enter a value between 0 and 255", vbCritical)
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' The mask boxes use the same 0..255 rule as the address boxes. Each octet is checked on its
    ''' own, with no check across the four.
    ''' </summary>
    Private Sub txtSNM1_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtSNM1.Validating

        If (Len(txtSNM1.Text) = 0 OrElse txtSNM1.Text Like "*[!0-9]*" OrElse txtSNM1.Text > 255 OrElse txtSNM1.Text < 0) Then
            MsgBox("Enter a value between 0 and 255", vbCritical)
            e.Cancel = True
        End If
    End Sub

    Private Sub txtSNM2_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtSNM2.Validating

        If (Len(txtSNM2.Text) = 0 OrElse txtSNM2.Text Like "*[!0-9]*" OrElse txtSNM2.Text > 255 OrElse txtSNM2.Text < 0) Then
            MsgBox("Enter a value between 0 and 255", vbCritical)
            e.Cancel = True
        End If
    End Sub

    Private Sub txtSNM3_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtSNM3.Validating

        If (Len(txtSNM3.Text) = 0 OrElse txtSNM3.Text Like "*[!0-9]*" OrElse txtSNM3.Text > 255 OrElse txtSNM3.Text < 0) Then
            MsgBox("Enter a value between 0 and 255", vbCritical)
            e.Cancel = True
        End If
    End Sub

    Private Sub txtSNM4_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtSNM4.Validating

        If (Len(txtSNM4.Text) = 0 OrElse txtSNM4.Text Like "*[!0-9]*" OrElse txtSNM4.Text > 255 OrElse txtSNM4.Text < 0) Then
            MsgBox("Enter a value between 0 and 255", vbCritical)
            e.Cancel = True
        End If
    End Sub

    Private Sub txtROU_IP1_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtROU_IP1.Validating

        If (Len(txtROU_IP1.Text) = 0 OrElse txtROU_IP1.Text Like "*[!0-9]*" OrElse txtROU_IP1.Text > 255 OrElse txtROU_IP1.Text < 0) Then
            MsgBox("Enter a value between 0 and 255", vbCritical)
            e.Cancel = True
        End If
    End Sub

    Private Sub txtROU_IP2_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtROU_IP2.Validating

        If (Len(txtROU_IP2.Text) = 0 OrElse txtROU_IP2.Text Like "*[!0-9]*" OrElse txtROU_IP2.Text > 255 OrElse txtROU_IP2.Text < 0) Then
            MsgBox("Enter a value between 0 and 255", vbCritical)
            e.Cancel = True
        End If
    End Sub

    Private Sub txtROU_IP3_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtROU_IP3.Validating

        If (Len(txtROU_IP3.Text) = 0 OrElse txtROU_IP3.Text Like "*[!0-9]*" OrElse txtROU_IP3.Text > 255 OrElse txtROU_IP3.Text < 0) Then
            MsgBox("Enter a value between 0 and 255", vbCritical)
            e.Cancel = True
        End If
    End Sub

    Private Sub txtROU_IP4_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtROU_IP4.Validating

        If (Len(txtROU_IP4.Text) = 0 OrElse txtROU_IP4.Text Like "*[!0-9]*" OrElse txtROU_IP4.Text > 255 OrElse txtROU_IP4.Text < 0) Then
            MsgBox("Enter a value between 0 and 255", vbCritical)
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Builds one Intel HEX data record from the twelve boxes and saves it together with an
    ''' end-of-file record. Nothing is written if either dialog is cancelled.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        Dim FolderBrowserDialog1 = New FolderBrowserDialog
        Dim SaveFileDialog1 As FileDialog = New SaveFileDialog
        Dim myHexString As String

        ' The prefix is the record header: byte count 10 (16 bytes), load address 0000 and record
        ' type 00 (data). Each octet then becomes two hex digits; for example, 10 gives "A",
        ' padded to "0A", and 200 gives "C8". With the defaults the twelve bytes are 0A0000C8
        ' FFFFFF00 0A000001.
        myHexString = "10000000" + ZeroFill(Hex(txtMGV_IP1.Text), 2) + ZeroFill(Hex(txtMGV_IP2.Text), 2) + ZeroFill(Hex(txtMGV_IP3.Text), 2) + ZeroFill(Hex(txtMGV_IP4.Text), 2) + _
                         ZeroFill(Hex(txtSNM1.Text), 2) + ZeroFill(Hex(txtSNM2.Text), 2) + ZeroFill(Hex(txtSNM3.Text), 2) + ZeroFill(Hex(txtSNM4.Text), 2) + _
                         ZeroFill(Hex(txtROU_IP1.Text), 2) + ZeroFill(Hex(txtROU_IP2.Text), 2) + ZeroFill(Hex(txtROU_IP3.Text), 2) + ZeroFill(Hex(txtROU_IP4.Text), 2)

        ' Four FF bytes bring the data to the 16 bytes the count field declares. Adding or
        ' removing bytes means changing "10" to match.
        myHexString = myHexString + "FFFFFFFF"
        ' The checksum is taken before the colon is added, because CalcChecksum reads the string
        ' as hex pairs.
        myHexString = ":" + myHexString + CalcChecksum(myHexString)

        ' The folder chosen here only sets where the save dialog opens. The path actually written
        ' is the one the user confirms in the save dialog.
        If FolderBrowserDialog1.ShowDialog = DialogResult.OK Then
            SaveFileDialog1.InitialDirectory = FolderBrowserDialog1.SelectedPath
            SaveFileDialog1.FileName = "EEPROM.hex"

            If (SaveFileDialog1.ShowDialog = DialogResult.OK) Then

                ' StreamWriter creates the file or overwrites an existing one, and the Using block
                ' disposes it even if a write throws.
                Using myHexFile As New System.IO.StreamWriter(SaveFileDialog1.FileName)

                    myHexFile.WriteLine(myHexString)
                    ' Intel HEX end-of-file record.
                    myHexFile.WriteLine(":00000001FF")

                    myHexFile.Close()
                End Using
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns myStr padded on the left with zeros to myLen characters. It builds myLen -
    ''' Len(myStr) spaces and then replaces them with zeros, which leaves the digits untouched
    ''' because Hex output contains no spaces.
    ''' </summary>
    Private Function ZeroFill(ByVal myStr As String, ByVal myLen As Integer) As String
        If (Len(myStr) < myLen) Then
            ' Left-pads with zeros, so Hex(5) = "5" becomes "05". Strings already at or over myLen
            ' are returned unchanged.
            ZeroFill = Replace(Space(myLen - Len(myStr)) + myStr, " ", "0")
        Else
            ZeroFill = myStr
        End If

    End Function
    ''' <summary>
    ''' Expects an even-length string of hex digit pairs with no colon.
    ''' </summary>
    Private Function CalcChecksum(ByVal myStr As String) As String
        Dim myNum As Integer
        Dim k As Integer = 0

        ' Walks the string two characters at a time, parses each pair as a hex byte through the &H
        ' prefix, and adds it to k. With the defaults, the bytes of
        ' 100000000A0000C8FFFFFF000A000001FFFFFFFF sum to 2022, whose low byte is 230 (0xE6). The
        ' checksum is then 256 - 230 = 26, written "1A".
        For myNum = 1 To Len(myStr) Step 2
            k = k + Int("&H" + Mid(myStr, myNum, 2))
            ' Masking each step keeps k within 0..255, so only the low byte of the sum counts.
            k = (k And &HFF)
        Next

        ' Two's complement of the byte sum, so the record's bytes plus this value total 0 mod 256.
        ' A sum of 0x23 gives 256 - 35 = 221, written "DD". A sum of 0 gives "00".
        CalcChecksum = ZeroFill(Hex((256 - k) And &HFF), 2)

    End Function

End Class
