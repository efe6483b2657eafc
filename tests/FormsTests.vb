Imports System.IO
Imports System.Reflection

''' <summary>
''' The dialogs, the log, the field mappings and the debug window, in this process. Its log is
''' named after the test exe, beside it.
''' </summary>
Public Class FormsTests

    ''' <summary>
    ''' The program's log for this process: same folder and base name as the test exe. Logged
    ''' measures it, and the rotation test deletes it and fills it.
    ''' </summary>
    Private ReadOnly csLog As String = Path.Combine(Application.StartupPath, Path.GetFileNameWithoutExtension(Application.ExecutablePath) & ".log")

    ''' <summary>
    ''' Only the form's direct Controls are searched by name, so a control inside a container would
    ''' come back as Nothing.
    ''' </summary>
    Private Shared Function Find(ByVal _oForm As Form, ByVal _sName As String) As Control
        Return _oForm.Controls(_sName)
    End Function

    ''' <summary>
    ''' The cast requires the named control to be a Button. The control is returned after the click
    ''' so a test can read what the click changed, such as the caption going from Details to Hide.
    ''' </summary>
    Private Shared Function Click(ByVal _oForm As Form, ByVal _sName As String) As Control
        CType(Find(_oForm, _sName), Button).PerformClick()
        Return Find(_oForm, _sName)
    End Function

    ''' <summary>
    ''' What the log gained while _oAction ran.
    ''' </summary>
    Private Function Logged(ByVal _oAction As Action) As String
        ' Works only if the action appends to the log. The earlier length, taken in bytes and 0
        ' when there is no log yet, becomes the character offset where the new text starts.
        Dim liBefore As Long = If(File.Exists(csLog), New FileInfo(csLog).Length, 0)
        _oAction()
        Return File.ReadAllText(csLog).Substring(CInt(liBefore))
    End Function

    <Fact>
    Public Sub MessageDetailsShowsAndHidesTheLongText()
        Using loForm As New frmMessage(1, "Short", "Long")
            loForm.Show()
            Assert.Equal("Hide", Click(loForm, "cBtnDetails").Text)
            Assert.True(Find(loForm, "cRtbLong").Visible)
            Assert.Equal("Details", Click(loForm, "cBtnDetails").Text)
            Assert.False(Find(loForm, "cRtbLong").Visible)
            ' Toggling the details sets no DialogResult, so the form stays open until OK.
            Assert.Equal(DialogResult.None, loForm.DialogResult)
            Click(loForm, "cBtnOK")
            Assert.Equal(DialogResult.OK, loForm.DialogResult)
        End Using

        ' With empty long text there is nothing to show, so the Details button is hidden.
        Using loForm As New frmMessage(1, "Short", String.Empty)
            loForm.Show()
            Assert.False(Find(loForm, "cBtnDetails").Visible)
        End Using
    End Sub

    <Fact>
    Public Sub DontShowCheckboxMakesOKReturnYesOrNo()
        For Each lbChecked As Boolean In {True, False}
            Using loForm As New frmMessage(3, "Short", String.Empty, "Do not show again")
                ' ShowDialog blocks until the form closes, so the checkbox and the OK click are
                ' driven from the Shown event, which runs inside the dialog's own message loop.
                AddHandler loForm.Shown, Sub()
                                             CType(Find(loForm, "cChbDontShow"), CheckBox).Checked = lbChecked
                                             Click(loForm, "cBtnOK")
                                         End Sub
                ' OK reports the checkbox: Yes when it is checked, No when it is not.
                Assert.Equal(If(lbChecked, DialogResult.Yes, DialogResult.No), loForm.ShowDialog())
            End Using
        Next
    End Sub

    <Fact>
    Public Sub QuestionYesGivesOKAndNoGivesCancel()
        ' Type 5 relabels the two buttons. cBtnDetails becomes Yes and gives OK; cBtnOK becomes No
        ' and gives Cancel.
        For Each lsButton As String In {"cBtnDetails", "cBtnOK"}
            Using loForm As New frmMessage(5, "Go on?")
                Assert.Equal("Yes", Find(loForm, "cBtnDetails").Text)
                Assert.Equal("No", Find(loForm, "cBtnOK").Text)
                AddHandler loForm.Shown, Sub() Click(loForm, lsButton)
                Assert.Equal(If(lsButton = "cBtnDetails", DialogResult.OK, DialogResult.Cancel), loForm.ShowDialog())
            End Using
        Next
    End Sub

    <Fact>
    Public Sub TypesOneToFiveSetIconAndTitle()
        ' Indexed by type minus one. Type 6 is titled Error, as type 2 is, but the assertion below
        ' expects it to get no image.
        Dim lsTitles() As String = {"Information", "Error", "Warning", "Critical Error", "Question", "Error"}

        For liType As Integer = 1 To 6
            Using loForm As New frmMessage(liType, "Short", String.Empty)
                Assert.Equal(lsTitles(liType - 1), loForm.Text)
                Assert.Equal(liType <= 5, CType(Find(loForm, "cLabImage"), Label).Image IsNot Nothing)
            End Using
        Next
    End Sub

    <Fact>
    Public Sub MessageBoxExShowsItsTypeAndLogsInformation()
        Dim loMethod As MethodBase = MethodBase.GetCurrentMethod
        ' With these arguments the dialog is still open when the call returns. The log line is
        ' Information even though the dialog shows a warning.
        Dim lsLogged As String = Logged(Sub() Assert.True(MessageBoxEx(loMethod, String.Empty, "Shown", False, False, enErrType.enWarning)))
        ' Single fails if no frmMessage is open, or if an earlier test left one open.
        Dim loForm As frmMessage = Application.OpenForms.OfType(Of frmMessage).Single()

        Assert.Equal("Warning", loForm.Text)
        Assert.Matches("; Information; .*MessageBoxExShowsItsTypeAndLogsInformation\(\); Shown; ", lsLogged)
        loForm.Close()

        ' LogOnly writes the entry without opening any form; the extended text follows the message
        ' in the log line.
        lsLogged = Logged(Sub() MessageBoxEx(loMethod, "Extended", "Log only", True, LogOnly))
        Assert.Empty(Application.OpenForms.OfType(Of frmMessage))
        Assert.Contains("; Information; ", lsLogged)
        Assert.Contains("; Log only; Extended", lsLogged)
    End Sub

    <Fact>
    Public Sub ErrorActionLogsAndTheLogMovesToOldPastItsLimit()
        Dim lsOld As String = Path.ChangeExtension(csLog, ".old")
        Dim loMethod As MethodBase = MethodBase.GetCurrentMethod
        ' Starting with no log makes the baseline 0, so the anchored pattern below must match the
        ' whole file.
        File.Delete(csLog)
        Dim lsLogged As String = Logged(Sub() Assert.True(ErrorAction(loMethod, "Extended", "Info", "More", Not Modal, LogOnly)))

        ' One line: timestamp with milliseconds, level, class and method signature, the info and
        ' more texts joined by a space, then the extended text.
        Assert.Matches("^\d{4}\.\d\d\.\d\d \d\d:\d\d:\d\d:\d{3}; Error; CSVImporter\.Tests\.FormsTests Void ErrorActionLogsAndTheLogMovesToOldPastItsLimit\(\); Info More; Extended\r?\n$", lsLogged)

        ' 1000 KiB of filler puts the log past its limit. The next entry is still written, and
        ' then the whole file moves to .old, as the Crossing check shows.
        File.WriteAllText(csLog, New String("x"c, 1000 * 1024))
        ErrorAction(loMethod, "Crossing", "Info", String.Empty, Not Modal, LogOnly)
        Assert.False(File.Exists(csLog))
        Assert.Contains("Crossing", File.ReadAllText(lsOld))

        ' After the move, the next entry starts a fresh log that holds nothing from before.
        ErrorAction(loMethod, "Next", "Info", String.Empty, Not Modal, LogOnly)
        Assert.Contains("; Error; ", File.ReadAllText(csLog))
        Assert.DoesNotContain("Crossing", File.ReadAllText(csLog))
    End Sub

    <Fact>
    Public Sub FieldMappingsAddItemRemoveCountAndEnumerate()
        Dim loFields As New colPBFields

        Dim loKeyed As clsPBField = loFields.Add("name", "Name", "Name", True, "NameKey")
        loFields.Add("phone", "Phone", "Phone", True)
        loFields.Add("mobile", "Phone2", "Phone2", False, "MobileKey")

        ' A string index looks up by key. An integer index is 1-based, so index 2 is the second
        ' mapping added, phone.
        Assert.Same(loKeyed, loFields("NameKey"))
        Assert.Equal("Phone", loFields(2).DBFieldName)
        Assert.Equal(3, loFields.Count)
        Assert.Equal({"name", "phone", "mobile"}, loFields.Cast(Of clsPBField).Select(Function(f) f.TMFieldName))

        ' Removing position 1 shifts the rest down, so position 2 now holds the mobile mapping.
        loFields.Remove(1)
        Assert.Equal(2, loFields.Count)
        Assert.Equal("Phone2", loFields(2).DBFieldName)
        loFields.Remove("MobileKey")
        Assert.Equal({"phone"}, loFields.Cast(Of clsPBField).Select(Function(f) f.TMFieldName))
        Assert.ThrowsAny(Of Exception)(Function() loFields("MobileKey"))
    End Sub

    <Fact>
    Public Sub FieldMappingsRefuseAKeyInUseInAnyCase()
        Dim loFields As New colPBFields
        ' A WinForms timer ticks on the UI thread, which keeps running while the modal error
        ' dialog pumps messages.
        Dim loTimer As New Timer With {.Interval = 50}

        ' The error dialog is modal: the timer answers it.
        AddHandler loTimer.Tick, Sub()
                                     For Each loForm As frmMessage In Application.OpenForms.OfType(Of frmMessage).ToList()
                                         Click(loForm, "cBtnOK")
                                     Next
                                 End Sub
        ' The key differs from "KEY" only in case.
        loFields.Add("name", "Name", "Name", True, "Key")
        loTimer.Start()
        Try
            ' The refused Add opens a modal error and returns Nothing once the timer clicks OK.
            Assert.Null(loFields.Add("other", "Other", "Other", True, "KEY"))
        Finally
            ' Stopped in Finally so a failing assertion does not leave the timer clicking dialogs
            ' in later tests.
            loTimer.Stop()
        End Try
        Assert.Equal(1, loFields.Count)
        ' The lookup ignores case: "key" finds the mapping added as "Key".
        Assert.Equal("name", loFields("key").TMFieldName)
    End Sub

    <Fact>
    Public Sub DebugWindowShowsTheRunsLogNewestOnTopAndStaysOpen()
        Dim loForm As frmDebug

        ' Mono keeps the machine's registry in this folder, here one beside the test exe.
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(Application.StartupPath, "registry"))
        ' Written under the registry folder set above, before frmDebug is created.
        Microsoft.Win32.Registry.SetValue(clsRegistry.csRegKey & "CSVImporter", "CSVImporter_Debug", "1")
        loForm = New frmDebug
        Try
            loForm.Show()
            Dim loLog As TextBox = CType(Find(loForm, "cTxbLog"), TextBox)
            ' The 20-second bound makes a run that never logs fail the test instead of hanging it.
            Dim loUntil As Date = Date.Now.AddSeconds(20)
            ' No config beside the test exe: the run opens it, fails and logs the error.
            While Not loLog.Text.Contains("OpenOLEDB") AndAlso Date.Now < loUntil
                ' The test waits on the UI thread, so pumping messages here lets the form's run
                ' proceed and fill the textbox.
                Application.DoEvents()
            End While

            ' Newest on top: the OpenOLEDB error is first, and the Opening line written before it
            ' is second.
            Dim lsLines() As String = loLog.Text.Split({Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries)
            Assert.Contains("OpenOLEDB", lsLines(0))
            Assert.EndsWith("  Opening CSVImporter_Config.mdb database.", lsLines(1))
            Assert.Equal(FormWindowState.Normal, loForm.WindowState)
            Application.DoEvents()
            Assert.True(loForm.Visible)

            Click(loForm, "cBtnClearLog")
            Assert.Equal(String.Empty, loLog.Text)
        Finally
            loForm.Close()
            ' Resets the globals the debug window set, so later tests do not run in debug mode.
            gbIsInDebugMode = False
            goDebugLog = Nothing
        End Try
    End Sub

End Class
