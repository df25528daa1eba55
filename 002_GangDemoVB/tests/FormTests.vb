''' <summary>
''' Drives the real Form1 as a user does, on the stand-ins of stubs/, with a card folder of its
''' own holding two project files.
''' </summary>
Public Class FormTests
  Implements IDisposable

  ''' <summary>
  ''' Declared against the same library file so a test can run a status poll itself, outside the
  ''' form, and move the programmer along before the form's own first poll.
  ''' </summary>
  Private Declare Sub GetProgStatus Lib "UPP1X_DLL.dll" (ByVal channel As Int32, ByRef result As Int32, ByVal resString As String)

  ''' <summary>
  ''' Press(n) clicks the first n names in this order, and each click enables the next button.
  ''' Press(3) therefore ends with the channel open, and any n above 5 runs past the array.
  ''' </summary>
  Private Shared ReadOnly Sequence As String() = {"btnAbortAll", "btnGetProgIDs", "btnInitChannel", "btnGetFiles", "btnOpenAFile"}
  ''' <summary>
  ''' xUnit builds a new instance for each test, so every test gets its own form, card folder and
  ''' timer.
  ''' </summary>
  Private ReadOnly form As New GangDemoVB.Form1()
  ''' <summary>
  ''' The "N" format gives 32 hex digits with no hyphens. Dispose removes this folder and also the
  ''' sibling file card + ".prj" that the FileUp test writes.
  ''' </summary>
  Private ReadOnly card As String = Path.Combine(Path.GetTempPath(), "vbcard-" + Guid.NewGuid().ToString("N"))
  ''' <summary>
  ''' A Windows Forms timer ticks on the UI thread and only while messages are pumped. It still
  ''' fires inside a modal dialog's own message loop, which is how open dialogs get answered.
  ''' </summary>
  Private WithEvents dialogs As New Timer With {.Interval = 100}
  Private answerButton As String
  Private answerText As String

  Public Sub New()
    Directory.CreateDirectory(card)
    ' Points the programmer's card at this test's folder. GetFiles is expected to list exactly the
    ' two files written below.
    Environment.SetEnvironmentVariable("MMC_DIR", card)
    ' The 16 hex digits of Flash show up as "Flash=8 bytes" in GetProjParams. The L, F, H and 0
    ' lines come back as Lockbits, Fuse0, Fuse1 and Cal0 in GetFuses.
    File.WriteAllText(Path.Combine(card, "alpha.prj"), "Device=demo chip" + vbCrLf + "Flash=0C9434000C944F00" + vbCrLf + "L=3C" + vbCrLf + "F=E2" + vbCrLf + "H=D9" + vbCrLf + "0=A5" + vbCrLf)
    ' A second, longer file gives GetFiles a Place 1 entry, a target for picking a file other than
    ' the first, and the count of 2 that UploadWhileAFileIsOpenIsRefused checks.
    File.WriteAllText(Path.Combine(card, "beta.prj"), "Device=other" + vbCrLf + "Flash=" + New String("5"c, 1200) + vbCrLf)
    dialogs.Start()
    form.Show()
    ' Lets the messages queued by Show run before a test reads or clicks any control.
    Application.DoEvents()
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    ' The timer is stopped first so no tick answers a dialog while the form is closing.
    dialogs.Dispose()
    form.Close()
    form.Dispose()
    Directory.Delete(card, True)
    ' File.Delete raises no error when the file was never written.
    File.Delete(card + ".prj")
  End Sub

  Private Function [Get](ByVal name As String) As Control
    ' Searches nested containers too. Index 0 throws if no control has the name.
    Return form.Controls.Find(name, True)(0)
  End Function

  Private ReadOnly Property Log As String
    Get
      Return [Get]("Memo").Text
    End Get
  End Property

  Private ReadOnly Property Status As String
    Get
      ' Reads the first item of the strip, where the form writes its status text.
      Return CType([Get]("statusBar"), StatusStrip).Items(0).Text
    End Get
  End Property

  Private ReadOnly Property Files As ComboBox
    Get
      Return CType([Get]("comboBoxFiles"), ComboBox)
    End Get
  End Property

  Private Sub Click(ByVal name As String)
    ' PerformClick does nothing on a disabled button. Without this check, a wrong enable state
    ' would pass silently and fail later in an unrelated wait.
    Assert.True([Get](name).Enabled, name + " is disabled")
    CType([Get](name), Button).PerformClick()
    ' Pumps the messages the handler posted so its effects are visible to the next assertion.
    Application.DoEvents()
  End Sub

  ''' <summary>Presses the first buttons of Restart All, GetProgIDs, InitChannel, GetFiles, OpenAFile.</summary>
  Private Sub Press(ByVal steps As Integer)
    For i As Integer = 0 To steps - 1
      Click(Sequence(i))
    Next
  End Sub

  ''' <summary>Runs a handler whose button the form keeps disabled at that point.</summary>
  Private Sub Handler(ByVal method As String)
    ' Passes Nothing as the sender. A misspelled name makes GetMethod return Nothing and the call
    ' throws.
    GetType(GangDemoVB.Form1).GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, New Object() {Nothing, EventArgs.Empty})
  End Sub

  ''' <summary>
  ''' Pumps messages every 10 ms so the form's timers keep polling, and gives up after 10 seconds.
  ''' The result is the index of the first match at or after from.
  ''' </summary>
  Private Function WaitFor(ByVal text As String, Optional ByVal from As Integer = 0) As Integer
    Dim ending As DateTime = DateTime.Now.AddSeconds(10)
    Do While Log.IndexOf(text, from, StringComparison.Ordinal) < 0
      Assert.True(DateTime.Now < ending, "no '" + text + "' in the log:" + vbCrLf + Log)
      Application.DoEvents()
      Threading.Thread.Sleep(10)
    Loop
    Return Log.IndexOf(text, from, StringComparison.Ordinal)
  End Function

  Private Sub AssertInOrder(ByVal ParamArray parts As String())
    Dim at As Integer = 0
    For Each part As String In parts
      ' Each part is searched from the end of the previous match. So in ">c< erase Chip", "*",
      ' ">F<", the star must follow the erase line and ">F<" must follow that star.
      at = WaitFor(part, at) + part.Length
    Next
  End Sub

  ''' <summary>Answers the next modal dialog: types into its file name box, then presses the button.</summary>
  Private Sub Answer(ByVal button As String, Optional ByVal text As String = Nothing)
    ' Must be called before the click that opens the dialog. The next tick that finds a dialog
    ' uses the answer once.
    answerButton = button
    answerText = text
  End Sub

  ''' <summary>Gives an open dialog the expected answer, and closes one that nobody expects.</summary>
  Private Sub dialogs_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles dialogs.Tick
    ' Any visible form other than the main one is taken as the open dialog.
    Dim dialog As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f IsNot form AndAlso f.Visible)
    If dialog Is Nothing Then Exit Sub
    Dim press As Button = dialog.Controls.OfType(Of Button)().FirstOrDefault(Function(b) b.Text = answerButton)
    ' Cleared right away, so a later dialog with no new Answer finds no button and is closed.
    answerButton = Nothing
    If press Is Nothing Then
      ' Closing the unexpected dialog keeps a test from hanging in its modal loop.
      dialog.Close()
      Exit Sub
    End If
    If answerText IsNot Nothing Then
      ' Only a plain ComboBox on the same row as the pressed button gets the text. First throws if
      ' the dialog has none.
      dialog.Controls.OfType(Of ComboBox)().First(Function(c) c.GetType() Is GetType(ComboBox) AndAlso c.Top = press.Top).Text = answerText
    End If
    press.PerformClick()
  End Sub

  ''' <summary>
  ''' Depth first, so buttons inside panels or other containers are found as well.
  ''' </summary>
  Private Shared Iterator Function AllButtons(ByVal parent As Control) As IEnumerable(Of Button)
    For Each c As Control In parent.Controls
      If TypeOf c Is Button Then Yield CType(c, Button)
      For Each b As Button In AllButtons(c)
        Yield b
      Next
    Next
  End Function

  <Fact>
  Public Sub StartDisablesEveryButtonButRestartAll()
    For Each b As Button In AllButtons(form)
      ' Expects true only for btnAbortAll, so that button must be enabled and every other one
      ' disabled.
      Assert.Equal(b.Name = "btnAbortAll", b.Enabled)
    Next
  End Sub

  <Fact>
  Public Sub RestartAllClearsTheLogAndEnablesGetProgIDs()
    ' Seeding the log shows Restart All replaces its text: afterwards it holds exactly
    ' "AbortAll():".
    [Get]("Memo").Text = "old lines"
    Press(1)
    Assert.Equal("AbortAll():", Log)
    Assert.True([Get]("btnGetProgIDs").Enabled)
    Assert.False([Get]("btnInitChannel").Enabled)
  End Sub

  <Fact>
  Public Sub GetProgIDsCountsOnlyTheShortLinesOfTheBuffer()
    Press(2)
    AssertInOrder("GetProgIDs: PRG-0001", "GetProgIDs: stand-in programmer library", "GetProgIDs: Devices found 1")
    Assert.True([Get]("btnInitChannel").Enabled)
  End Sub

  <Fact>
  Public Sub InitChannelOpensTheChannel()
    Press(3)
    WaitFor("Initchannel Channel: 0-> Result: progFound, Message: programmer PRG-0001 on channel 0")
    For Each name As String In {"btnGetFiles", "btnTargetVoltage", "btnDownloadFile", "cbDownOverFlash"}
      Assert.True([Get](name).Enabled, name)
    Next
    ' Opening stays disabled until GetFiles has filled the list.
    Assert.False([Get]("btnOpenAFile").Enabled)
  End Sub

  <Fact>
  Public Sub GetFilesListsEveryFileOfTheBufferAndSelectsTheFirst()
    Press(4)
    AssertInOrder("GetFileNames Channel: 0-> Result: resOk", "Place: 0 -> alpha.prj", "Place: 1 -> beta.prj")
    Assert.Equal({"alpha.prj", "beta.prj"}, Files.Items.Cast(Of String)())
    Assert.Equal(0, Files.SelectedIndex)
    Assert.Equal("Files found: 2", Status)
    Assert.True([Get]("btnOpenAFile").Enabled AndAlso [Get]("btnDeleteFile").Enabled AndAlso [Get]("btnGetProjParams").Enabled)
  End Sub

  <Fact>
  Public Sub PickedFileIsTheOneOpened()
    Press(4)
    ' Choosing index 1 shows the handler opens the selected entry, not the first one.
    Files.SelectedIndex = 1
    Click("btnOpenAFile")
    WaitFor("OpenAFile Channel: 0 ,'beta.prj' -> Result: resOk")
  End Sub

  <Fact>
  Public Sub OpenAFileTogglesBetweenOpenAndClose()
    Press(5)
    WaitFor("OpenAFile Channel: 0 ,'alpha.prj' -> Result: resOk")
    Assert.Equal("CloseAfile", [Get]("btnOpenAFile").Text)
    Assert.Equal(" FileOpen: alpha.prj", Status)
    Assert.True([Get]("btnEraseDevice").Enabled AndAlso [Get]("btnProgDevice").Enabled AndAlso [Get]("btnVerifyAll").Enabled AndAlso [Get]("btnGetFuses").Enabled)
    ' While a file is open, the list and GetFiles are locked. The second half reverses all of
    ' this.
    Assert.False(Files.Enabled OrElse [Get]("btnGetFiles").Enabled)

    Click("btnOpenAFile")
    WaitFor("CloseAfile Channel: 0-> Result: resOk")
    Assert.Equal(" FileOpen: none", Status)
    Assert.Equal("OpenAfile", [Get]("btnOpenAFile").Text)
    Assert.False([Get]("btnEraseDevice").Enabled OrElse [Get]("btnProgDevice").Enabled OrElse [Get]("btnVerifyAll").Enabled OrElse [Get]("btnGetFuses").Enabled)
    Assert.True(Files.Enabled AndAlso [Get]("btnGetFiles").Enabled)
  End Sub

  <Fact>
  Public Sub EraseDeviceErasesTheTarget()
    Press(5)
    Click("btnEraseDevice")
    WaitFor("EraseDevice Channel: 0-> Result: resOk, Message: chip erased")
  End Sub

  <Fact>
  Public Sub GetTargetVoltageShowsVolts()
    Press(3)
    Click("btnTargetVoltage")
    ' The library reports 3.30, while the status bar shows the value reformatted as "3.3 Volt ".
    WaitFor("GetTargVolt Channel: 0 , -> Result: resOk, Message: 3.30")
    Assert.Equal("3.3 Volt ", Status)
  End Sub

  <Fact>
  Public Sub ProgramWalksEveryStepToDone()
    Press(4)
    Files.SelectedIndex = 1
    Click("btnOpenAFile")
    Click("btnProgDevice")
    AssertInOrder("ProgDevice Channel: 0-> Result: resOk", ">c< erase Chip", "*", ">F< program Flash", "*", ">V< verify Flash", "*",
                  ">done< :) ", " sec.", "ReleaseTarget Channel: 0-> Result: resOk")
    Assert.Equal(" programming finished", Status)
    Assert.True([Get]("btnVerifyAll").Enabled)

    ' The programmer runs the next cycle to its end before the first poll.
    Dim done As Integer = WaitFor(">done<")
    Click("btnProgDevice")
    ' Nine direct polls, with nothing waited on between them.
    For i As Integer = 1 To 9
      GetProgStatus(0, 0, Space(100))
    Next
    ' Searching past the first ">done<" makes sure the second run produced its own.
    WaitFor(">done<", done + 1)
  End Sub

  <Fact>
  Public Sub PatchedProgramLeavesThePatchOnTheTarget()
    Press(5)
    CType([Get]("cbDownOverFlash"), CheckBox).Checked = True
    Click("btnProgDevice")
    AssertInOrder("ProgDevice DownOverBlockF is set : 0 -> Result: resOk, Message: 8 bytes patched at 0x07D0",
                  "ProgDevice Channel: 0-> Result: resOk", ">done<")

    CType([Get]("cbDownOverFlash"), CheckBox).Checked = False
    ' Closing and reopening with the box unchecked loads the file without the patch, so the verify
    ' compares the patched target against the original bytes.
    Click("btnOpenAFile")
    Click("btnOpenAFile")
    Click("btnVerifyAll")
    WaitFor(">Error<")
  End Sub

  <Fact>
  Public Sub VerifyAfterProgramEndsDone()
    Press(5)
    Click("btnProgDevice")
    Dim done As Integer = WaitFor(">done<")
    Click("btnVerifyAll")
    AssertInOrder("VerifyDevice Channel: 0-> Result: resOk", ">V< verify Flash", ">done<")
    ' AssertInOrder could have matched the programming run's ">done<". A later last index proves
    ' the verify produced a new one.
    Assert.True(Log.LastIndexOf(">done<", StringComparison.Ordinal) > done)
  End Sub

  <Fact>
  Public Sub GetFusesShowsTheProgrammedBytes()
    Press(5)
    Click("btnProgDevice")
    WaitFor(">done<")
    Click("btnGetFuses")
    ' Lines ending in "0x" check only the label, for bytes the project file does not set.
    AssertInOrder("Lockbits : 0x3C", "Fuse0    : 0xE2", "Fuse1    : 0xD9", "Fuse2    : 0x", "Fuse5    : 0x", "Cal0     : 0xA5", "Cal3     : 0x")
  End Sub

  <Fact>
  Public Sub DeleteFileRemovesItOrClosesTheOpenFile()
    Press(4)
    ' Confirms the delete prompt that the click is expected to raise.
    Answer("Yes")
    Click("btnDeleteFile")
    WaitFor("DeleteAfile Channel: 0 ,'alpha.prj' -> Result: resOk")
    Assert.Equal({"beta.prj"}, Files.Items.Cast(Of String)())
    Assert.False(File.Exists(Path.Combine(card, "alpha.prj")))

    Click("btnOpenAFile")
    ' With a file open, Delete closes it instead of removing it, so beta.prj stays on the card.
    Click("btnDeleteFile")
    WaitFor("CloseAfile Channel: 0-> Result: resOk")
    Assert.True(File.Exists(Path.Combine(card, "beta.prj")))
  End Sub

  <Fact>
  Public Sub FileUpCopiesTheChosenFileToTheCard()
    ' Written beside the card folder, not in it, so the upload has something new to copy. Its
    ' Place is 2 after alpha and beta.
    Dim local As String = card + ".prj"
    File.WriteAllText(local, "Flash=00112233" + vbCrLf)
    Press(3)
    Answer("Open", local)
    Click("btnDownloadFile")
    AssertInOrder("DownloadAFile in progress", "DownloadAFile Channel: 0 -> Result: resOk", "Place: 2 -> " + Path.GetFileName(local))
    Assert.Contains(Path.GetFileName(local), Files.Items.Cast(Of String)())
    Assert.Equal(File.ReadAllText(local), File.ReadAllText(Path.Combine(card, Path.GetFileName(local))))
  End Sub

  <Fact>
  Public Sub GetProjParamsListsTheParametersThenCloses()
    Press(4)
    Click("btnGetProjParams")
    AssertInOrder("GetProjParams: alpha.prj", "Parm: 0-> Device=demo chip", "Parm: 1-> Flash=8 bytes", "Parm: 2-> L=3C",
                  "Parm: 5-> 0=A5", "CloseAfile Channel: 0-> Result: resOk")
  End Sub

  <Fact>
  Public Sub DoubleClickClearsTheLog()
    Press(2)
    ' OnDoubleClick is protected, so reflection raises the DoubleClick event without a mouse.
    GetType(Control).GetMethod("OnDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke([Get]("Memo"), New Object() {EventArgs.Empty})
    Assert.Equal("", Log)
  End Sub

  <Fact>
  Public Sub MistakesGiveTheirOwnLogLines()
    ' An empty card leaves nothing to select or open. Its handlers are run directly because their
    ' buttons stay disabled.
    For Each name As String In Directory.GetFiles(card)
      File.Delete(name)
    Next
    Press(4)
    For Each name As String In {"btnOpenAFile_Click", "btnGetProjParams_Click", "btnDeleteFile_Click", "btnProgDevice_Click", "btnVerifyAll_Click", "btnGetFuses_Click"}
      Handler(name)
    Next
    AssertInOrder("OpenAFile Channel: 0 , ERROR : not File seleted !!", "GetProjParams: no File selected",
                  "DeleteAfile Channel: 0 , ERROR : not File seleted !!", "ProgDevice Channel: 0 , ERROR : no File open !!",
                  "VerifyDevice Channel: 0 , ERROR : no File open !!", "GetFuse Channel: 0 , ERROR : no File open !!")
  End Sub

  <Fact>
  Public Sub UploadWhileAFileIsOpenIsRefused()
    Press(5)
    Click("btnDownloadFile")
    AssertInOrder("DownloadAFile Channel: 0 -> Result: invFName", "DownloadAFile Channel: 0 , ERROR :  File is open !!")
    ' The refused upload added nothing to the card.
    Assert.Equal(2, Directory.GetFiles(card).Length)
  End Sub

  <Fact>
  Public Sub RefusedPatchStopsBeforeProgDevice()
    Press(5)
    CType([Get]("cbDownOverFlash"), CheckBox).Checked = True
    ' This offset makes the patch step fail with ParmErr.
    [Get]("edDownOverFlash").Text = "65530"
    Click("btnProgDevice")
    WaitFor("ProgDevice DownOverBlockF is set : 0 -> Result: ParmErr")
    ' The missing ProgDevice line proves programming never started after the refused patch.
    Assert.DoesNotContain("ProgDevice Channel", Log)
  End Sub

  <Fact>
  Public Sub VerifyOfAnErasedTargetEndsInErrorAndStopsPolling()
    Press(5)
    Click("btnEraseDevice")
    Click("btnVerifyAll")
    Dim errorAt As Integer = WaitFor(">Error<")
    Dim seen As String = Log
    ' About 400 ms of pumping with an unchanged log shows polling stopped at the error.
    For i As Integer = 1 To 40
      Application.DoEvents()
      Threading.Thread.Sleep(10)
    Next
    Assert.Equal(seen, Log)
    Assert.True([Get]("btnVerifyAll").Enabled)

    ' The programmer reaches the same error again before the next verify's first poll.
    Click("btnVerifyAll")
    ' One direct poll, after which a second ">Error<" is expected past the first.
    GetProgStatus(0, 0, Space(100))
    WaitFor(">Error<", errorAt + 1)
  End Sub
End Class
