' Shows a set of device settings, read from the registry under HKEY_LOCAL_MACHINE, in text boxes,
' check boxes and combo boxes, and writes each control's value back when the user changes it.
' Check boxes and combo boxes write at once from their change events. Text settings are written
' only when their matching button is clicked. The load handler fills every control from the stored
' values, and because each check box's CheckedChanged handler writes the registry, loading can
' itself rewrite settings. Menu items exit, open the About and Help forms, and ask a web service
' whether a newer version exists.
Imports Microsoft.Win32


''' <summary>
''' Holds no settings state of its own: the registry is the store, and the controls mirror it. The
''' only field is the version string.
''' </summary>
Public Class Form1

    ''' <summary>
    ''' Sent unchanged to the update service and shown on the About form. The update check relies on
    ''' the service answering the literal "Current Version" when this value is up to date.
    ''' </summary>
    Private CurrentVersion As String = "1.05"

    ''' <summary>
    ''' Any text other than exactly "Portrait" writes 0, so an empty or edited combo text counts as
    ''' landscape. Load reads 1 as Portrait and any other value, including a missing one, as
    ''' Landscape.
    ''' </summary>
    Private Sub ComboBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox1.SelectedIndexChanged
        If ComboBox1.Text = "Portrait" Then
            Registry.SetValue("HKEY_LOCAL_MACHINE\Software\HTC\Camera\Image", "EnableEncodePortrait", 1, RegistryValueKind.DWord)
        Else
            Registry.SetValue("HKEY_LOCAL_MACHINE\Software\HTC\Camera\Image", "EnableEncodePortrait", 0, RegistryValueKind.DWord)
        End If
    End Sub

    ''' <summary>
    ''' The box is inverted: checked writes UseJointStereo 0 with both pool values at 50, and
    ''' unchecked writes 1 with both at 30. The three values always change together, but Load looks
    ''' only at UseJointStereo, so pool values changed elsewhere are neither shown nor restored
    ''' until the box is toggled.
    ''' </summary>
    Private Sub CheckBox2_CheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox2.CheckedChanged
        If CheckBox2.Checked = True Then
            Registry.SetValue("HKEY_LOCAL_MACHINE\Software\Microsoft\Bluetooth\A2DP\Settings", "UseJointStereo", 0, RegistryValueKind.DWord)
            Registry.SetValue("HKEY_LOCAL_MACHINE\Software\Microsoft\Bluetooth\A2DP\Settings", "MaxSupportedBitPool", 50, RegistryValueKind.DWord)
            Registry.SetValue("HKEY_LOCAL_MACHINE\Software\Microsoft\Bluetooth\A2DP\Settings", "BitPool", 50, RegistryValueKind.DWord)

        Else
            Registry.SetValue("HKEY_LOCAL_MACHINE\Software\Microsoft\Bluetooth\A2DP\Settings", "UseJointStereo", 1, RegistryValueKind.DWord)
            Registry.SetValue("HKEY_LOCAL_MACHINE\Software\Microsoft\Bluetooth\A2DP\Settings", "MaxSupportedBitPool", 30, RegistryValueKind.DWord)
            Registry.SetValue("HKEY_LOCAL_MACHINE\Software\Microsoft\Bluetooth\A2DP\Settings", "BitPool", 30, RegistryValueKind.DWord)
        End If
    End Sub

    ''' <summary>
    ''' Writes 1 when checked and 0 when not. Load treats only a stored 1 as checked.
    ''' </summary>
    Private Sub CheckBox3_CheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox3.CheckedChanged
        If CheckBox3.Checked = True Then
            Registry.SetValue("HKEY_LOCAL_MACHINE\Drivers\BuiltIn\AllLEDMgr", "Index", 1, RegistryValueKind.DWord)
        Else
            Registry.SetValue("HKEY_LOCAL_MACHINE\Drivers\BuiltIn\AllLEDMgr", "Index", 0, RegistryValueKind.DWord)
        End If
    End Sub

    ''' <summary>
    ''' Load reads this same flag back, so a missing value reads as 0 and shows unchecked.
    ''' </summary>
    Private Sub CheckBox1_CheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
        If CheckBox1.Checked = True Then
            Registry.SetValue("HKEY_LOCAL_MACHINE\Software\Microsoft\Inbox\Settings", "SMSNoSentMsg", 1, RegistryValueKind.DWord)
        Else
            Registry.SetValue("HKEY_LOCAL_MACHINE\Software\Microsoft\Inbox\Settings", "SMSNoSentMsg", 0, RegistryValueKind.DWord)
        End If
    End Sub

    ''' <summary>
    ''' Every read passes Nothing as the default, so a missing key or value yields Nothing. In an
    ''' Int32 variable that becomes 0, and in a text box it leaves the field empty. Any assignment
    ''' below that changes a check box's state runs that box's CheckedChanged handler, which writes
    ''' the setting straight back.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Sets the label on About's default instance, which is the same instance that MenuItem3
        ' shows later.
        About.Label3.Text = "Version: " & CurrentVersion

        Dim SMSTextVar As String
        SMSTextVar = Registry.GetValue("HKEY_LOCAL_MACHINE\Software\Microsoft\Inbox\Svc\SMS", "MessageSent", Nothing)
        TextBox1.Text = SMSTextVar

        Dim HScrollBarVar As String
        ' A DWord comes back as a number and is turned into its decimal text here, so Button2 can
        ' parse that same text back into a DWord.
        HScrollBarVar = Registry.GetValue("HKEY_LOCAL_MACHINE\System\GWE", "cyHScr", Nothing)
        TextBox2.Text = HScrollBarVar

        Dim VScrollBarVar As String
        VScrollBarVar = Registry.GetValue("HKEY_LOCAL_MACHINE\System\GWE", "cxVScr", Nothing)
        TextBox3.Text = VScrollBarVar

        Dim OrientationVar As Int32
        ' Converts the returned Object to Int32 implicitly. Nothing becomes 0, so a missing value
        ' selects Landscape.
        OrientationVar = Registry.GetValue("HKEY_LOCAL_MACHINE\Software\HTC\Camera\Image", "EnableEncodePortrait", Nothing)
        If OrientationVar = 1 Then
            ComboBox1.Text = "Portrait"
        Else
            ComboBox1.Text = "Landscape"
        End If

        Dim NoSMSSentMsgVar As Int32
        NoSMSSentMsgVar = Registry.GetValue("HKEY_LOCAL_MACHINE\Software\Microsoft\Inbox\Settings", "SMSNoSentMsg", Nothing)
        If NoSMSSentMsgVar = 1 Then
            CheckBox1.Checked = True
        Else
            CheckBox1.Checked = False
        End If

        Dim A2DPStereoVar As Int32
        A2DPStereoVar = Registry.GetValue("HKEY_LOCAL_MACHINE\Software\Microsoft\Bluetooth\A2DP\Settings", "UseJointStereo", Nothing)
        ' Worked example: with no UseJointStereo value the variable is 0, so the box is set
        ' checked. If it started unchecked, its handler then writes UseJointStereo 0 and both pool
        ' values 50 during load.
        If A2DPStereoVar = 1 Then
            CheckBox2.Checked = False
        Else
            CheckBox2.Checked = True
        End If

        Dim BlinkingVar As Int32
        BlinkingVar = Registry.GetValue("HKEY_LOCAL_MACHINE\Drivers\BuiltIn\AllLEDMgr", "Index", Nothing)
        If BlinkingVar = 1 Then
            CheckBox3.Checked = True
        Else
            CheckBox3.Checked = False
        End If

        Dim ShowTitleBarClockVar As Int32
        ShowTitleBarClockVar = Registry.GetValue("HKEY_LOCAL_MACHINE\Software\Microsoft\Shell", "ShowTitleBarClock", Nothing)
        If ShowTitleBarClockVar = 1 Then
            CheckBox4.Checked = True
        Else
            CheckBox4.Checked = False
        End If

        Dim PIEScrollingVar As Int32
        PIEScrollingVar = Registry.GetValue("HKEY_LOCAL_MACHINE\Software\Microsoft\Internet Explorer\Navigation", "4-Way Nave", Nothing)
        ' The check is inverted to match CheckBox5's handler: a stored 0 and a missing value both
        ' show the box checked.
        If PIEScrollingVar = 0 Then
            CheckBox5.Checked = True
        Else
            CheckBox5.Checked = False
        End If

        Dim CustomTodayText As String
        CustomTodayText = Registry.GetValue("HKEY_LOCAL_MACHINE\Software\Microsoft\Shell\DeviceBeta", "Today", Nothing)
        TextBox4.Text = CustomTodayText

        Dim OperatorText As String
        ' Shows whatever string is stored here. Button5 writes the box text back to the same
        ' value.
        OperatorText = Registry.GetValue("HKEY_LOCAL_MACHINE\System\State\Phone", "Current Operator Name", Nothing)
        TextBox5.Text = OperatorText

        Dim vib As Int32
        vib = Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\OEM\VIB", "STRENGTH_LOW", Nothing)
        ' Only a stored 1 counts as checked; 0, a missing value and any other number show
        ' unchecked.
        If vib = 1 Then
            CheckBox6.Checked = True
        Else
            CheckBox6.Checked = False
        End If

        Dim disconnect As Int32
        disconnect = Registry.GetValue("HKEY_LOCAL_MACHINE\ControlPanel\Phone", "Flags2", Nothing)
        ' Only exactly 16 reads as checked. A value with further bits set, such as 17, shows
        ' unchecked, and checking or unchecking the box then replaces the whole of Flags2 with 16
        ' or 0.
        If disconnect = 16 Then
            CheckBox7.Checked = True
        Else
            CheckBox7.Checked = False
        End If

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Stores the text as a string value. An empty box stores an empty string rather than
        ' removing the value, and unlike the scrollbar buttons there is no Try, so a failed write
        ' raises out of the handler.
        Registry.SetValue("HKEY_LOCAL_MACHINE\Software\Microsoft\Inbox\Svc\SMS", "MessageSent", TextBox1.Text, RegistryValueKind.String)
    End Sub

    Private Sub MenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem2.Click
        Application.Exit()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        ' With DWord kind the box text must parse as a 32-bit integer. Empty or non-numeric text
        ' makes SetValue throw; the stored size stays and the user is told.
        Try
            Registry.SetValue("HKEY_LOCAL_MACHINE\System\GWE", "cyHScr", TextBox2.Text, RegistryValueKind.DWord)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("The thickness must be a whole number.", "Scrollbar")
        End Try
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Try
            ' Applies the same whole-number rule as Button2, here for the value that Load put into
            ' TextBox3.
            Registry.SetValue("HKEY_LOCAL_MACHINE\System\GWE", "cxVScr", TextBox3.Text, RegistryValueKind.DWord)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("The thickness must be a whole number.", "Scrollbar")
        End Try
    End Sub

    Private Sub MenuItem3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem3.Click
        ' Shows the default About instance, whose version label Load has already set.
        About.Show()
    End Sub

    Private Sub MenuItem5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem5.Click
        Help.Show()
    End Sub

    ''' <summary>
    ''' Writes 1 when checked and 0 when not, the same mapping Load uses to set the box.
    ''' </summary>
    Private Sub CheckBox4_CheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox4.CheckedChanged
        If CheckBox4.Checked = True Then
            Registry.SetValue("HKEY_LOCAL_MACHINE\Software\Microsoft\Shell", "ShowTitleBarClock", 1, RegistryValueKind.DWord)
        Else
            Registry.SetValue("HKEY_LOCAL_MACHINE\Software\Microsoft\Shell", "ShowTitleBarClock", 0, RegistryValueKind.DWord)
        End If
    End Sub

    ''' <summary>
    ''' The box is inverted: checked writes 0 and unchecked writes 1, the reverse of the other check
    ''' boxes and matching the inverted read in Load.
    ''' </summary>
    Private Sub CheckBox5_CheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox5.CheckedChanged
        If CheckBox5.Checked = True Then
            Registry.SetValue("HKEY_LOCAL_MACHINE\Software\Microsoft\Internet Explorer\Navigation", "4-Way Nave", 0, RegistryValueKind.DWord)
        Else
            Registry.SetValue("HKEY_LOCAL_MACHINE\Software\Microsoft\Internet Explorer\Navigation", "4-Way Nave", 1, RegistryValueKind.DWord)
        End If
    End Sub

    Private Sub MenuItem4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem4.Click
        ' The Try covers creating the service proxy, the call and the browser launch, so a failure
        ' at any of these steps ends in the single error message below.
        Try
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            Dim UpdateService As New com.welrirel.www.Updates()
            ' ToString runs on the service result. A Nothing result would throw here and be
            ' reported as a failed check.
            Dim VersionNumberCheck As String = UpdateService.PPC6800Hacks(CurrentVersion).ToString()
            System.Windows.Forms.Cursor.Current = Cursors.Default
            ' The comparison is exact and case-sensitive. Any other reply is treated as the newer
            ' version's number and inserted into the prompt text.
            If VersionNumberCheck = "Current Version" Then
                System.Windows.Forms.MessageBox.Show("You have the most recent version.", "Version", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
            Else
                Dim messageVar As String = "There is a newer version available (" & VersionNumberCheck & ")! Would you like to download it?"
                Dim iconVar As MessageBoxIcon = MessageBoxIcon.Question
                Dim result As DialogResult = System.Windows.Forms.MessageBox.Show(messageVar, "Version", MessageBoxButtons.YesNo, iconVar, MessageBoxDefaultButton.Button1)
                If result = DialogResult.Yes Then
                    ' This launch is inside the Try, so if the browser cannot start the user sees
                    ' the "Unable to check" message even though the version check itself
                    ' succeeded.
                    Diagnostics.Process.Start("iexplore", "http://www.welrirel.com/")
                End If
            End If
        Catch ex As Exception
            ' The cursor is reset here as well, because an exception skips the reset that follows
            ' the service call.
            System.Windows.Forms.Cursor.Current = Cursors.Default
            System.Windows.Forms.MessageBox.Show("Unable to check for newer version. Please try again later.", "Version")
        End Try
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        ' Saves the box text as a string value. An empty box stores an empty string.
        Registry.SetValue("HKEY_LOCAL_MACHINE\Software\Microsoft\Shell\DeviceBeta", "Today", TextBox4.Text, RegistryValueKind.String)
    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        ' Saves the box text as a string value, the same one Load reads into TextBox5.
        Registry.SetValue("HKEY_LOCAL_MACHINE\System\State\Phone", "Current Operator Name", TextBox5.Text, RegistryValueKind.String)
    End Sub

    Private Sub CheckBox6_CheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox6.CheckedChanged
        ' Writes 1 when checked and 0 when not. Load treats only a stored 1 as checked.
        If CheckBox6.Checked = True Then
            Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\OEM\VIB", "STRENGTH_LOW", 1, RegistryValueKind.DWord)
        Else
            Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\OEM\VIB", "STRENGTH_LOW", 0, RegistryValueKind.DWord)
        End If
    End Sub

    Private Sub CheckBox7_CheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox7.CheckedChanged
        ' Writes exactly 16 or 0, replacing any other bits that Flags2 held.
        If CheckBox7.Checked = True Then
            Registry.SetValue("HKEY_LOCAL_MACHINE\ControlPanel\Phone", "Flags2", 16, RegistryValueKind.DWord)
        Else
            Registry.SetValue("HKEY_LOCAL_MACHINE\ControlPanel\Phone", "Flags2", 0, RegistryValueKind.DWord)
        End If
    End Sub

    Private Sub ComboBox2_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox2.SelectedIndexChanged
        ' The text must exactly match one of the six names. Any other text, including an empty
        ' string, writes nothing and leaves the stored value unchanged. Each color combo writes a
        ' fixed four-byte binary value under the same Color key, and only the value name differs
        ' between handlers.
        Dim color As String = ComboBox2.Text

        If color = "Blue" Then
            Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Color", "40", New Byte() {&H66, &H99, &HFF, &H0}, RegistryValueKind.Binary)
        ElseIf color = "Red" Then
            Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Color", "40", New Byte() {&HFF, &H0, &H0, &H0}, RegistryValueKind.Binary)
        ElseIf color = "Green" Then
            Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Color", "40", New Byte() {&H19, &HFA, &H59, &H0}, RegistryValueKind.Binary)
        ElseIf color = "Yellow" Then
            Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Color", "40", New Byte() {&HFF, &HF5, &H52, &H0}, RegistryValueKind.Binary)
        ElseIf color = "Black" Then
            Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Color", "40", New Byte() {&H0, &H0, &H0, &H0}, RegistryValueKind.Binary)
        ElseIf color = "White" Then
            Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Color", "40", New Byte() {&HFF, &HFF, &HFF, &H0}, RegistryValueKind.Binary)
        End If
    End Sub

    Private Sub ComboBox3_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox3.SelectedIndexChanged
        ' Same six choices as ComboBox2, written to the value named "39". Load does not read any
        ' of the color values back, so these combos start without reflecting the stored value.
        Dim color As String = ComboBox3.Text

        If color = "Blue" Then
            Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Color", "39", New Byte() {&H66, &H99, &HFF, &H0}, RegistryValueKind.Binary)
        ElseIf color = "Red" Then
            Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Color", "39", New Byte() {&HFF, &H0, &H0, &H0}, RegistryValueKind.Binary)
        ElseIf color = "Green" Then
            Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Color", "39", New Byte() {&H19, &HFA, &H59, &H0}, RegistryValueKind.Binary)
        ElseIf color = "Yellow" Then
            Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Color", "39", New Byte() {&HFF, &HF5, &H52, &H0}, RegistryValueKind.Binary)
        ElseIf color = "Black" Then
            Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Color", "39", New Byte() {&H0, &H0, &H0, &H0}, RegistryValueKind.Binary)
        ElseIf color = "White" Then
            Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Color", "39", New Byte() {&HFF, &HFF, &HFF, &H0}, RegistryValueKind.Binary)
        End If
    End Sub

    Private Sub ComboBox4_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox4.SelectedIndexChanged
        ' Same six choices, written to the value named "4".
        Dim color As String = ComboBox4.Text

        If color = "Blue" Then
            Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Color", "4", New Byte() {&H66, &H99, &HFF, &H0}, RegistryValueKind.Binary)
        ElseIf color = "Red" Then
            Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Color", "4", New Byte() {&HFF, &H0, &H0, &H0}, RegistryValueKind.Binary)
        ElseIf color = "Green" Then
            Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Color", "4", New Byte() {&H19, &HFA, &H59, &H0}, RegistryValueKind.Binary)
        ElseIf color = "Yellow" Then
            Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Color", "4", New Byte() {&HFF, &HF5, &H52, &H0}, RegistryValueKind.Binary)
        ElseIf color = "Black" Then
            Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Color", "4", New Byte() {&H0, &H0, &H0, &H0}, RegistryValueKind.Binary)
        ElseIf color = "White" Then
            Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Color", "4", New Byte() {&HFF, &HFF, &HFF, &H0}, RegistryValueKind.Binary)
        End If
    End Sub

    Private Sub ComboBox5_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox5.SelectedIndexChanged
        Dim color As String = ComboBox5.Text

        ' The Blue entry here writes a different byte array from the Blue entry of the other color
        ' combos, while the other five choices write the same arrays as elsewhere.
        If color = "Blue" Then
            Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Color", "6", New Byte() {&H12, &H76, &HB2, &H0}, RegistryValueKind.Binary)
        ElseIf color = "Red" Then
            Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Color", "6", New Byte() {&HFF, &H0, &H0, &H0}, RegistryValueKind.Binary)
        ElseIf color = "Green" Then
            Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Color", "6", New Byte() {&H19, &HFA, &H59, &H0}, RegistryValueKind.Binary)
        ElseIf color = "Yellow" Then
            Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Color", "6", New Byte() {&HFF, &HF5, &H52, &H0}, RegistryValueKind.Binary)
        ElseIf color = "Black" Then
            Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Color", "6", New Byte() {&H0, &H0, &H0, &H0}, RegistryValueKind.Binary)
        ElseIf color = "White" Then
            Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Color", "6", New Byte() {&HFF, &HFF, &HFF, &H0}, RegistryValueKind.Binary)
        End If
    End Sub

    Private Sub ComboBox6_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox6.SelectedIndexChanged
        ' Same six choices, written to the value named "9". Unmatched text writes nothing.
        Dim color As String = ComboBox6.Text

        If color = "Blue" Then
            Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Color", "9", New Byte() {&H66, &H99, &HFF, &H0}, RegistryValueKind.Binary)
        ElseIf color = "Red" Then
            Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Color", "9", New Byte() {&HFF, &H0, &H0, &H0}, RegistryValueKind.Binary)
        ElseIf color = "Green" Then
            Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Color", "9", New Byte() {&H19, &HFA, &H59, &H0}, RegistryValueKind.Binary)
        ElseIf color = "Yellow" Then
            Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Color", "9", New Byte() {&HFF, &HF5, &H52, &H0}, RegistryValueKind.Binary)
        ElseIf color = "Black" Then
            Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Color", "9", New Byte() {&H0, &H0, &H0, &H0}, RegistryValueKind.Binary)
        ElseIf color = "White" Then
            Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Color", "9", New Byte() {&HFF, &HFF, &HFF, &H0}, RegistryValueKind.Binary)
        End If
    End Sub
End Class
