Imports System.IO
Imports System.Reflection
Imports Microsoft.Win32
Imports NUnit.Framework
Imports Stubs.Server

''' <summary>
''' PPC-6800 Hacks as a user works it: its main form shown under Xvfb, values in Mono's registry,
''' its menus clicked, message boxes answered by a timer, the update stand-in started in-process.
''' </summary>
<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class Form1Tests
    ''' <summary>
    ''' Registry.GetValue and SetValue need a full key name starting with its root, so R and W
    ''' prepend this prefix to paths given relative to the local machine hive.
    ''' </summary>
    Private Const HKLM As String = "HKEY_LOCAL_MACHINE\"
    ''' <summary>
    ''' Form under test; each test makes a new one through Open and TearDown disposes it.
    ''' </summary>
    Private F As Form1

    ''' <summary>
    ''' Tests write their registry values before calling this, because showing the form is what
    ''' makes it read them into its controls.
    ''' </summary>
    Private Sub Open()
        F = New Form1()
        F.Show()
    End Sub

    <TearDown>
    Public Sub CloseForm()
        If F IsNot Nothing Then F.Dispose()
        ' Clearing the field keeps the next test from reaching a form that belongs to an earlier
        ' one.
        F = Nothing
    End Sub

    Private Function C(ByVal name As String) As Control
        ' Searches nested children too, so controls on tab pages are found; a name with no match
        ' throws on the index and fails the test.
        Return F.Controls.Find(name, True)(0)
    End Function

    Private Function Options(ByVal index As Integer) As MenuItem
        ' Items of the first top-level menu; the tests use index 0 for About, 1 for the update
        ' check and 2 for Help.
        Return F.Menu.MenuItems(0).MenuItems(index)
    End Function

    Private Shared Function R(ByVal key As String, ByVal name As String) As Object
        ' Gives Nothing when the key is missing and the Nothing default when only the value is
        ' missing; DWORDs come back as Integer and binary values as Byte arrays.
        Return Registry.GetValue(HKLM & key, name, Nothing)
    End Function

    Private Shared Sub W(ByVal key As String, ByVal name As String, ByVal value As Object)
        ' SetValue picks the registry kind from the .NET type, so Integer arguments become DWORDs
        ' and String arguments become strings.
        Registry.SetValue(HKLM & key, name, value)
    End Sub

    ''' <summary>Clicks the menu item or button, answers the message box it shows with the named button and returns the box's text.</summary>
    Private Shared Function Answer(ByVal item As Object, ByVal button As String) As String
        Dim text As String = Nothing
        ' A WinForms timer ticks on the UI thread, including inside the message loop a modal box
        ' runs, which is what lets it answer a box while PerformClick is still blocked.
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               Dim box = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(x) x.GetType().Name = "MessageBoxForm")
                               ' Ticks that come before the box appears do nothing, and polling
                               ' goes on every 100 ms.
                               If box Is Nothing Then Return
                               ' Stopped at once so a single call answers only one box.
                               t.Stop()
                               ' Mono's message box draws its text itself; it keeps it in this field.
                               text = box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)
                               Dim b = box.Controls.OfType(Of Button)().FirstOrDefault(Function(x) x.Text = button)
                               ' A box without the wanted button is still closed, so a wrong
                               ' button name fails on the assertion instead of hanging the test.
                               If b Is Nothing Then box.Close() Else b.PerformClick()
                           End Sub
        t.Start()
        ' Returns only once the box it opened is closed; when no box opens, the result stays
        ' Nothing.
        item.PerformClick()
        ' Disposing here keeps an unfired timer from answering a box shown by a later step.
        t.Dispose()
        Return text
    End Function

    <Test>
    Public Sub LoadReadsEachValueIntoItsControl()
        ' All values go in before Open so the load path reads them; 13 and 14 are written as
        ' DWORDs and must appear in the text boxes as digits.
        W("Software\Microsoft\Inbox\Svc\SMS", "MessageSent", "Sent!")
        W("System\GWE", "cyHScr", 13)
        W("System\GWE", "cxVScr", 14)
        W("Software\HTC\Camera\Image", "EnableEncodePortrait", 1)
        W("Software\Microsoft\Inbox\Settings", "SMSNoSentMsg", 1)
        W("Software\Microsoft\Bluetooth\A2DP\Settings", "UseJointStereo", 1)
        W("Drivers\BuiltIn\AllLEDMgr", "Index", 1)
        W("Software\Microsoft\Shell", "ShowTitleBarClock", 1)
        W("Software\Microsoft\Internet Explorer\Navigation", "4-Way Nave", 1)
        W("Software\Microsoft\Shell\DeviceBeta", "Today", "Hello")
        W("System\State\Phone", "Current Operator Name", "Op")
        W("SOFTWARE\OEM\VIB", "STRENGTH_LOW", 1)
        W("ControlPanel\Phone", "Flags2", 17)
        Open()
        Assert.AreEqual({"Sent!", "13", "14", "Hello", "Op", "Portrait"},
                        {"TextBox1", "TextBox2", "TextBox3", "TextBox4", "TextBox5", "ComboBox1"}.Select(Function(n) C(n).Text).ToArray())
        ' 1 checks boxes 1, 3, 4 and 6; boxes 2 and 5 are inverted; only an exact 16 checks box 7.
        Assert.AreEqual({True, False, True, True, False, True, False},
                        Enumerable.Range(1, 7).Select(Function(i) CType(C("CheckBox" & i), CheckBox).Checked).ToArray())
    End Sub

    <Test>
    Public Sub LoadWithMissingValuesShowsDefaultsAndWritesThemBack()
        ' Each value is deleted without throwing when it is absent, so the test starts the same
        ' whether or not earlier tests wrote it; CreateSubKey opens the key if it already exists.
        For Each kn In {"Software\HTC\Camera\Image|EnableEncodePortrait", "Software\Microsoft\Bluetooth\A2DP\Settings|UseJointStereo", "Software\Microsoft\Internet Explorer\Navigation|4-Way Nave"}
            Using k = Registry.LocalMachine.CreateSubKey(kn.Split("|")(0))
                k.DeleteValue(kn.Split("|")(1), False)
            End Using
        Next
        Open()
        Assert.AreEqual("Landscape", C("ComboBox1").Text)
        Assert.AreEqual(0, R("Software\HTC\Camera\Image", "EnableEncodePortrait"))
        Assert.IsTrue(CType(C("CheckBox2"), CheckBox).Checked)
        ' With UseJointStereo missing, box 2 comes up checked and writes its checked values, 0, 50
        ' and 50, as the later table shows.
        Assert.AreEqual({0, 50, 50}, {"UseJointStereo", "MaxSupportedBitPool", "BitPool"}.Select(Function(n) R("Software\Microsoft\Bluetooth\A2DP\Settings", n)).ToArray())
        Assert.IsTrue(CType(C("CheckBox5"), CheckBox).Checked)
        Assert.AreEqual(0, R("Software\Microsoft\Internet Explorer\Navigation", "4-Way Nave"))
    End Sub

    <Test>
    Public Sub OrientationAndCheckBoxesWriteTheirDwords()
        Open()
        ' Setting Text to an item's text selects that item, which runs the form's handler that
        ' writes the DWORD.
        C("ComboBox1").Text = "Portrait"
        Assert.AreEqual(1, R("Software\HTC\Camera\Image", "EnableEncodePortrait"))
        C("ComboBox1").Text = "Landscape"
        Assert.AreEqual(0, R("Software\HTC\Camera\Image", "EnableEncodePortrait"))
        ' box | key | value | checked | unchecked
        For Each row In {"1|Software\Microsoft\Inbox\Settings|SMSNoSentMsg|1|0",
                         "2|Software\Microsoft\Bluetooth\A2DP\Settings|UseJointStereo|0|1",
                         "2|Software\Microsoft\Bluetooth\A2DP\Settings|MaxSupportedBitPool|50|30",
                         "2|Software\Microsoft\Bluetooth\A2DP\Settings|BitPool|50|30",
                         "3|Drivers\BuiltIn\AllLEDMgr|Index|1|0",
                         "4|Software\Microsoft\Shell|ShowTitleBarClock|1|0",
                         "5|Software\Microsoft\Internet Explorer\Navigation|4-Way Nave|0|1",
                         "6|SOFTWARE\OEM\VIB|STRENGTH_LOW|1|0",
                         "7|ControlPanel\Phone|Flags2|16|0"}
            ' Fields are box number, key, value, checked and unchecked values; for example box 7
            ' writes 16 when checked and 0 when cleared.
            Dim p = row.Split("|")
            Dim box = CType(C("CheckBox" & p(0)), CheckBox)
            ' Clearing before checking makes sure a change event fires even if loading left the
            ' box checked.
            box.Checked = False
            box.Checked = True
            ' The row is passed as the message so a failure names the box and value.
            Assert.AreEqual(CInt(p(3)), R(p(1), p(2)), row)
            box.Checked = False
            Assert.AreEqual(CInt(p(4)), R(p(1), p(2)), row)
        Next
    End Sub

    <Test>
    Public Sub SaveButtonsStoreTheirTextAndScrollBarSizesMustBeNumbers()
        Open()
        ' page | text box | button | key | value | text | stored
        For Each row In {"0|1|1|Software\Microsoft\Inbox\Svc\SMS|MessageSent|Gone|Gone",
                         "0|2|2|System\GWE|cyHScr|15|15",
                         "1|3|3|System\GWE|cxVScr|16|16",
                         "1|4|4|Software\Microsoft\Shell\DeviceBeta|Today|Hi there|Hi there",
                         "1|5|5|System\State\Phone|Current Operator Name|Net|Net"}
            Dim p = row.Split("|")
            ' Brings the text box's tab page to the front, as a user would before typing.
            CType(C("TabControl1"), TabControl).SelectedIndex = CInt(p(0))
            C("TextBox" & p(1)).Text = p(5)
            CType(C("Button" & p(2)), Button).PerformClick()
            ' Numeric rows are compared as Integer because scroll bar sizes are stored as DWORDs,
            ' e.g. "15" as 15, while "Gone" stays a string.
            Assert.AreEqual(If(IsNumeric(p(6)), CObj(CInt(p(6))), p(6)), R(p(3), p(4)), row)
        Next
        CType(C("TabControl1"), TabControl).SelectedIndex = 0
        ' A word and an empty box are both rejected, and cyHScr keeps the 15 stored by the loop
        ' above.
        For Each entry In {"wide", ""}
            C("TextBox2").Text = entry
            Assert.AreEqual("The thickness must be a whole number.", Answer(C("Button2"), "OK"))
            Assert.AreEqual(15, R("System\GWE", "cyHScr"))
        Next
    End Sub

    <Test>
    Public Sub ColourCombosWriteTheirBytes()
        Open()
        Dim blue = New Byte() {&H66, &H99, &HFF, 0}
        ' Each entry is a combo number and the registry value it writes; these four all store the
        ' same bytes for Blue.
        For Each cv In {"2|40", "3|39", "4|4", "6|9"}
            C("ComboBox" & cv.Split("|")(0)).Text = "Blue"
            Assert.AreEqual(blue, R("SOFTWARE\Microsoft\Color", cv.Split("|")(1)), cv)
        Next
        C("ComboBox5").Text = "Blue"
        Assert.AreEqual(New Byte() {&H12, &H76, &HB2, 0}, R("SOFTWARE\Microsoft\Color", "6"))
        ' After two changes, value "40" holds the bytes of the last choice.
        C("ComboBox2").Text = "Green"
        C("ComboBox2").Text = "Purple"
        Assert.AreEqual(New Byte() {&H19, &HFA, &H59, 0}, R("SOFTWARE\Microsoft\Color", "40"))
    End Sub

    <Test>
    Public Sub CheckForUpdatesAsksTheUpdateService()
        Dim dir = Path.Combine(Path.GetTempPath(), "ppc6800hacks-tests")
        Directory.CreateDirectory(dir)
        ' Removed first, so that the file existing later shows the browser was started.
        File.Delete(Path.Combine(dir, "browser.log"))
        StubServer.DataDirectory = dir
        Environment.SetEnvironmentVariable("STUB_LOG_DIR", dir)
        ' Puts the stubs folder ahead of PATH so the browser the form launches is looked up there
        ' first.
        Environment.SetEnvironmentVariable("PATH", Path.GetFullPath(Path.Combine(TestContext.CurrentContext.TestDirectory, "../../../../stubs/bin")) & ":" & Environment.GetEnvironmentVariable("PATH"))
        Dim server As New StubServer(8089)
        server.Start()
        Open()
        Try
            ' The served version equals the 1.05 the form reports in About, so no newer version is
            ' offered.
            File.WriteAllText(Path.Combine(dir, "updates.txt"), "PPC6800Hacks=1.05")
            Assert.AreEqual("You have the most recent version.", Answer(Options(1), "OK"))
            File.WriteAllText(Path.Combine(dir, "updates.txt"), "PPC6800Hacks=1.10")
            Dim prompt = "There is a newer version available (1.10)! Would you like to download it?"
            Assert.AreEqual(prompt, Answer(Options(1), "No"))
            ' Answering No must not start the browser.
            Assert.IsFalse(File.Exists(Path.Combine(dir, "browser.log")))
            Assert.AreEqual(prompt, Answer(Options(1), "Yes"))
            ' The browser runs as a separate process, so this waits up to 50 × 100 ms for its log
            ' line to end with a newline.
            For i = 1 To 50
                If File.Exists(Path.Combine(dir, "browser.log")) AndAlso File.ReadAllText(Path.Combine(dir, "browser.log")).EndsWith(vbLf) Then Exit For
                Threading.Thread.Sleep(100)
            Next
            Assert.AreEqual("http://www.welrirel.com/" & vbLf, File.ReadAllText(Path.Combine(dir, "browser.log")))
        Finally
            ' Stopped in Finally so a failed assertion does not leave the port in use.
            server.Stop()
        End Try
        ' With the server stopped, the check cannot reach it and the form reports the failure.
        Assert.AreEqual("Unable to check for newer version. Please try again later.", Answer(Options(1), "OK"))
    End Sub

    <Test>
    Public Sub AboutShowsTheVersion()
        Open()
        Options(0).PerformClick()
        ' Application.OpenForms looks the form up by its Name.
        Dim about = Application.OpenForms("About")
        Assert.IsTrue(about.Visible)
        Assert.AreEqual("Version: 1.05", about.Controls("Label3").Text)
        ' The menu item hides rather than closes, so the form stays open with Visible false.
        about.Menu.MenuItems(0).PerformClick()
        Assert.IsFalse(about.Visible)
    End Sub

    <Test>
    Public Sub HelpOpensTheGuideBesideTheProgram()
        Open()
        Options(2).PerformClick()
        ' Mono's WebBrowser has no engine (its Url stays empty), so the test follows the folder Help navigates in.
        Dim help = CType(Application.OpenForms("Help"), ppc6800hacks.Help)
        Assert.IsTrue(help.Visible)
        ' CurDir shows which folder Help looked in, here the folder holding the program's
        ' assembly.
        Assert.AreEqual(Path.GetDirectoryName(GetType(Form1).Assembly.Location), help.CurDir)
        StringAssert.Contains("Page 1", File.ReadAllText(Path.Combine(help.CurDir, "ppc6800hacks.htm")))
    End Sub

    <Test>
    Public Sub ExitClosesTheProgram()
        Open()
        F.Menu.MenuItems(1).PerformClick()
        ' Exit disposes the main form rather than only hiding it.
        Assert.IsTrue(F.IsDisposed)
        ' Takes the quit message that Exit posts, so that later tests' message boxes stay open.
        Application.DoEvents()
    End Sub
End Class
