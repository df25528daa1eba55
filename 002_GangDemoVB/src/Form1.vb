' Drives a device programmer on channel 0 through a native library from a Windows Forms window,
' and logs each call's result code and reply text to the Memo box. The handlers enforce a fixed
' order by enabling the next step as each one succeeds: abort and reset, discover programmers,
' initialise channel 0, list or download project files, open one, then erase, program, verify or
' read fuses. Programming and verification only start the work. A timer then polls the status on
' each tick until a finishing, error or timeout code sets the channel back to idle. Form-level
' fields carry the open-file flag, the selected file name, the programmer count, the channel state
' and the last status text between the handlers and the timer.
Imports System.Runtime.InteropServices

Partial Public Class Form1
  Inherits Form

  ''' <summary>
  ''' Progress state of the channel, kept in cStatus; the status timer treats any value other than
  ''' cIdle as an operation still running and keeps polling.
  ''' </summary>
  Enum chState
    cIdle = 0
    cProg = 1
    cErase = 2
    cVerify = 3
  End Enum

#Region "Implementation UPP1x DLL"

  ''' <summary>
  ''' Result codes the library hands back through each call's ByRef result argument. The numeric
  ''' value is what crosses the boundary, so each member must keep the value the library uses. Start
  ''' calls report resOk, while GetProgStatus reports step codes, progDone or an error code.
  ''' </summary>
  Public Enum tprgResult As Integer

    resNone = 0 'without sence
    resOk = 1 'operation without errors
    progDone = 2 'programming succesfully finished 
    noProg = 3 'no programmer found
    progFound = 4 'new programmers found (programming interface returned without fault)
    progBusy = 5 'programmer busy by application, another one use her program 
    progDefect = 6 'programmer damaged 
    progIdle = 7 'waiting for user aktion 
    progComErr = 8 'UART communication error 
    progTimeOutErr = 9 'timeoutError
    PwrDownErr = 10 'time failer at power down
    PwrSupplyErr = 11 'power supply failer
    SignatureErr = 12 'device signature not match
    invPassword = 13 'invalid password
    limitExc = 14 'the limit test detected mesurementerrors
    eraChip = 15 'Erase Chip
    eraFlash = 16 'erase flash 
    eraEEp = 17 'erase EEprom
    eraUsrRow = 18 'erase userrow 
    ProtectedErr = 19 'error writing protected device
    NotEmptyErr = 20 'error erasing not empty locations 
    prgFlash = 21 'program flash 
    prgEEp = 22 'program EEprom 
    prgUsrRow = 23 'program userrow 
    verifyFlash = 24 'verify flash 
    verifyEEp = 25 'verify EEprom 
    verifyUsrRow = 26 'verify userrow
    VerifyErr = 27 'error verificate the device
    dwnLoading = 28 'downloading a file in prg 
    ParmErr = 29 'error during parameterdownload
    dwnLoadErrF = 30 'error during programdata download
    dwnLoadErrE = 31 'error during eepromdata download
    dwnLoadErrU = 32 'error during userdata download
    invFile = 33 'invalid file or protected file 
    invFName = 34 'invalid filename
    FileExist = 35 'file is existing
    FileNotFound = 36 'file not found
    FileErr = 37 'file read error 
    FileDwnErr = 38 'error during filedownload 
    MMCok = 39 'FileSystem and MMC are ok
    MMCprotected = 40 'MMC chart protected
    MMCnoMedia = 41 'MMC chart not found
    MMCmissing = 42 'MMC chart missing
    MMCinitFailed = 43 'MMC initialisation is failed
    MMCresetFailed = 44 'MMC resetsignal failed
    MMCcheckFailed = 45 'MMCaccesscheck failed
    MMCnoProg = 46 'no writing sd by this programmer
    MMCprogBusy = 47 'programmer with attach sd is used by another application
    dummy = Int32.MaxValue 'dummy, forces generation 32 bit constants

  End Enum


  'GetProgIDs show his aviable programming interfaces 
  Public Declare Sub GetProgIDs Lib "UPP1X_DLL.dll" (ByRef result As tprgResult, ByVal resString As String)


  '
  ' <channel> desired UPP18 pro programming channel 0 - 3
  '
  ' initial device channel usualy after start of a software, the channel dedicated 
  Public Declare Sub InitChannel Lib "UPP1X_DLL.dll" (ByVal channel As Int32, ByRef result As tprgResult, ByVal resString As String)


  ''' <summary>
  ''' Like the other library calls here, it takes the channel, returns its code in result and writes
  ''' reply text into the caller's resString. Callers preallocate that buffer with Space(n) so the
  ''' reply has room, and the handlers split multi-line replies at line breaks.
  ''' </summary>
  Public Declare Sub GetFileNames Lib "UPP1X_DLL.dll" (ByVal channel As Int32, ByRef result As tprgResult, ByVal resString As String)

  Public Declare Sub OpenAfile Lib "UPP1X_DLL.dll" (ByVal channel As Int32, ByVal FileName As String, ByRef result As tprgResult, ByVal resString As String)

  Public Declare Sub DeleteAfile Lib "UPP1X_DLL.dll" (ByVal channel As Int32, ByVal FileName As String, ByRef result As tprgResult, ByVal resString As String)

  Public Declare Sub DownloadFile Lib "UPP1X_DLL.dll" (ByVal channel As Int32, ByVal FileName As String, ByRef result As tprgResult, ByVal resString As String)

  Public Declare Sub GetProjParams Lib "UPP1X_DLL.dll" (ByVal channel As Int32, ByVal FileName As String, ByRef result As tprgResult, ByVal resString As String)

  Public Declare Sub CloseAfile Lib "UPP1X_DLL.dll" (ByVal channel As Int32, ByRef result As tprgResult, ByVal resString As String)

  ''' <summary>
  ''' Volt comes back as an integer that btnTargetVoltage_Click divides by 100 for display.
  ''' </summary>
  Public Declare Sub GetTargVolt Lib "UPP1X_DLL.dll" (ByVal channel As Int32, ByRef Volt As Integer, ByRef result As tprgResult, ByVal resString As String)

  Public Declare Sub EraseDevice Lib "UPP1X_DLL.dll" (ByVal channel As Int32, ByRef result As tprgResult, ByVal resString As String)

  Public Declare Sub GetProgStatus Lib "UPP1X_DLL.dll" (ByVal channel As Int32, ByRef result As tprgResult, ByVal resString As String)

  Public Declare Sub ProgDevice Lib "UPP1X_DLL.dll" (ByVal channel As Int32, ByRef result As tprgResult, ByVal resString As String)

  Public Declare Sub ReleaseTarget Lib "UPP1X_DLL.dll" (ByVal channel As Int32, ByRef result As tprgResult, ByVal resString As String)

  Public Declare Sub VerifyDevice Lib "UPP1X_DLL.dll" (ByVal channel As Int32, ByRef result As tprgResult, ByVal resString As String)

  ''' <summary>
  ''' selfuse picks which value is read into fuse; DoGetFuses passes the letters L, F, H, E, I, J
  ''' and K and the digits 0 to 3.
  ''' </summary>
  Public Declare Sub GetFuses Lib "UPP1X_DLL.dll" (ByVal channel As Int32, ByVal selfuse As Char, ByRef fuse As Int32, ByRef result As tprgResult, ByVal resString As String)

  ''' <summary>
  ''' PData points to Count bytes placed at address Adr of the opened project's data.
  ''' </summary>
  Public Declare Sub DownOverBlockF Lib "UPP1X_DLL.dll" (ByVal channel As Int32, ByVal PData As System.IntPtr, ByVal Adr As Int32, ByVal Count As Int32, ByRef result As tprgResult, ByVal resString As String)

  ''' <summary>
  ''' Same argument layout as DownOverBlockF: pointer, start address and byte count.
  ''' </summary>
  Public Declare Sub DownOverBlockE Lib "UPP1X_DLL.dll" (ByVal channel As Int32, ByVal PData As System.IntPtr, ByVal Adr As Int32, ByVal Count As Int32, ByRef result As tprgResult, ByVal resString As String)

  Public Declare Sub DownOverBlockU Lib "UPP1X_DLL.dll" (ByVal channel As Int32, ByVal PData As System.IntPtr, ByVal Adr As Int32, ByVal Count As Int32, ByRef result As tprgResult, ByVal resString As String)


#End Region

#Region "Implementation Common APIs"

  ''' <summary>
  ''' Takes no channel and reports no result, so btnAbortAll_Click cannot tell whether it succeeded.
  ''' </summary>
  Public Declare Sub AbortAll Lib "UPP1X_DLL.dll" ()

#End Region

#Region "Implementation Win APIs"
  ''' <summary>
  ''' Millisecond tick count used to time programming and verification; elapsed seconds are the
  ''' difference of two readings divided by 1000.
  ''' </summary>
  Private Declare Function GetTickCount Lib "kernel32" () As Integer
#End Region

#Region "Local Global Variable"
  ''' <summary>
  ''' Set only after OpenAfile returns resOk, and cleared by CloseFile or abort. It switches
  ''' btnOpenAFile between opening and closing and gates programming, verification and fuse reads.
  ''' </summary>
  Private FileisOpen As Boolean = False
  ''' <summary>
  ''' Counted from the GetProgIDs reply; the status timer runs its loop this many times per tick and
  ''' stops once that many completions are counted.
  ''' </summary>
  Private ProgrammersFound As Int32 = 0
  Private cStatus As chState = chState.cIdle
  Private SelectedFile As String = ""
  ''' <summary>
  ''' Last status text seen by the timer, cleared when programming or verification starts.
  ''' </summary>
  Private strLast As String = ""
  ''' <summary>
  ''' Tick counts from GetTickCount, taken at the start and the end of an operation.
  ''' </summary>
  Private StartTime As Long
  Private EndTime As Long
#End Region


  Public Sub New()
    InitializeComponent()
  End Sub

#Region "Local Procedure"

  ''' <summary>
  ''' Disables every control inside grp except the one named btnAbortAll, which is matched by name
  ''' so the abort button stays usable while the rest of the group is locked.
  ''' </summary>
  Private Sub DisableButtons(ByVal grp As GroupBox)

    Dim c As Control

    For Each c In grp.Controls
      If c.Name <> "btnAbortAll" Then
        c.Enabled = False
      End If
    Next

  End Sub

  ''' <summary>
  ''' Mirror of DisableButtons: re-enables every child control of grp and leaves btnAbortAll
  ''' untouched.
  ''' </summary>
  Private Sub EnableButtons(ByVal grp As GroupBox)

    Dim c As Control

    For Each c In grp.Controls
      If c.Name <> "btnAbortAll" Then
        c.Enabled = True
      End If
    Next
  End Sub


#End Region

#Region "Event Handler"

  ''' <summary>
  ''' Starts with all four groups' controls disabled; the btnAbortAll handler is what later enables
  ''' btnGetProgIDs, so the sequence begins there.
  ''' </summary>
  Private Sub Form1_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown
    DisableButtons(GroupBox1)
    DisableButtons(GroupBox2)
    DisableButtons(GroupBox3)
    DisableButtons(GroupBox4)
  End Sub

  ''' <summary>
  ''' Resets the form to its starting state and tells the library to abort everything; the cursor is
  ''' restored in Finally even if a step throws.
  ''' </summary>
  Private Sub btnAbortAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAbortAll.Click

    Cursor.Current = Cursors.WaitCursor

    Try

      ' Globals init
      cStatus = chState.cIdle
      Memo.Clear()
      comboBoxFiles.IntegralHeight = False
      comboBoxFiles.Items.Clear()
      comboBoxFiles.Text = ""

      FileisOpen = False
      statusBar.Items(0).Text = ""
      ' Stopping the timer first keeps it from polling status while the form is being reset.
      TimerProgStatus.Enabled = False

      DisableButtons(GroupBox1)
      DisableButtons(GroupBox2)
      DisableButtons(GroupBox3)
      DisableButtons(GroupBox4)

      GroupBox2.Enabled = False
      btnOpenAFile.Text = "OpenAfile"

      Memo.AppendText("AbortAll():")
      ' Lets the cleared log and the new text paint before AbortAll runs on the UI thread.
      Application.DoEvents()

      ' first we abort all begining programming cycle
      AbortAll()

      ' Only the discovery button is re-enabled, so the user must run GetProgIDs again before
      ' anything else.
      btnGetProgIDs.Enabled = True

    Finally
      Cursor.Current = Cursors.Default
    End Try

  End Sub

  ''' <summary>
  ''' Asks the library for the connected programmers and counts them from the reply lines;
  ''' btnInitChannel is enabled only if at least one is counted.
  ''' </summary>
  Private Sub btnGetProgIDs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGetProgIDs.Click

    Dim result As tprgResult = tprgResult.resOk ' result value

    ' Auxiliary variables
    Dim i As Integer = 0 'indexes
    Dim hasDyn As Boolean = False
    Dim Splitted As String() 'works with StringSplit function
    ' Preallocated reply buffer; the library writes its text into it, so its length caps the reply
    ' size and unused space stays as blanks.
    Dim rString As String = Space(500) 'fixed string buffer
    Dim StrBuf As String = "" 'size must be alighed with 'rString'

    ' (GetProgIDs)
    ' call this function at the beginning of the programming process,
    ' devices discovered entries will be stored on the string passed 
    ' by reference. On success, the result variable will be => progFound
    ' ( result = tprgResult.progFound )

    statusBar.Items(0).Text = ""
    ProgrammersFound = 0
    GetProgIDs(result, rString)
    StrBuf = rString.ToString

    'parse the return string
    Splitted = StrBuf.Split(vbCrLf.ToCharArray(), StringSplitOptions.RemoveEmptyEntries)
    ' Stops one entry short of the end, which leaves out the last piece after the final line
    ' break, such as the buffer's trailing blanks. An all-blank reply splits into one entry, so
    ' the loop runs from 0 to -1 and does nothing.
    For i = LBound(Splitted) To UBound(Splitted) - 1
      ' Lines longer than 15 characters are logged but not counted as programmers.
      If Splitted(i).Length > 15 Then
        hasDyn = True
      Else
        ProgrammersFound = ProgrammersFound + 1 ' get the number of connect progammer or local progarmmer 
      End If
      Memo.AppendText("GetProgIDs: " + Splitted(i) + vbCrLf)
    Next

    Memo.AppendText("GetProgIDs: Devices found " + ProgrammersFound.ToString)
    Memo.AppendText(vbCrLf)
    If ProgrammersFound > 0 Then
      btnInitChannel.Enabled = True
    End If
  End Sub

  ''' <summary>
  ''' Initialises channel 0 only; the file and device buttons are unlocked only when the reply code
  ''' is progFound.
  ''' </summary>
  Private Sub btnInitChannel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInitChannel.Click

    Dim result As tprgResult = tprgResult.resOk
    Dim strResult As String = ""
    Dim rString As String = Space(500) 'similar CSrtring String

    statusBar.Items(0).Text = ""

    InitChannel(0, result, rString)
    strResult = rString.ToString ' convert to string
    Memo.AppendText("Initchannel Channel: 0-> Result: " + result.ToString + ", Message: " + strResult)
    Memo.AppendText(vbCrLf)
    If result = tprgResult.progFound Then

      EnableButtons(GroupBox4)
      GroupBox2.Enabled = True
      GroupBox3.Enabled = True
      GroupBox4.Enabled = True
      btnGetFiles.Enabled = True
      btnDownloadFile.Enabled = True
      btnTargetVoltage.Enabled = True

    End If
  End Sub

  ''' <summary>
  ''' Lists the project files stored on channel 0 in the combo box and enables the file buttons when
  ''' any are found. It is also called after a delete or a download to refresh the list.
  ''' </summary>
  Private Sub btnGetFiles_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGetFiles.Click

    Dim result As tprgResult = tprgResult.resOk
    Dim strResult As String = ""
    Dim i As Integer = 0
    Dim rString As String = Space(500)

    statusBar.Items(0).Text = ""
    comboBoxFiles.Enabled = True

    ' The delete and parameter buttons stay off until the new list shows that a file exists.
    btnDeleteFile.Enabled = False
    btnGetProjParams.Enabled = False

    comboBoxFiles.Items.Clear()
    comboBoxFiles.Text = ""

    GetFileNames(0, result, rString)
    strResult = rString.ToString
    Dim Splitted As String() = strResult.Split(vbCrLf.ToCharArray(), StringSplitOptions.RemoveEmptyEntries)
    Memo.AppendText("GetFileNames Channel: 0-> Result: " + result.ToString)
    Memo.AppendText(vbCrLf)

    If result = tprgResult.resOk Then
      For i = LBound(Splitted) To UBound(Splitted) - 1
        comboBoxFiles.Items.Add(Splitted(i))
        Memo.AppendText("GetFileNames Channel: 0, Place: " + i.ToString + " -> " + Splitted(i) + vbCrLf)
      Next
    End If

    ' After a completed For loop, i holds one past its last value, so here it equals the number of
    ' names added. For example, a split of four entries adds entries 0 to 2 and leaves i at 3. If
    ' the result was not resOk or no name was added, i is 0 and nothing is enabled.
    If i > 0 Then
      statusBar.Items(0).Text = "Files found: " + i.ToString
      ' Moving the index from -1 to 0 raises SelectedIndexChanged, which also updates
      ' SelectedFile.
      comboBoxFiles.SelectedIndex = 0
      btnOpenAFile.Enabled = True
      btnDeleteFile.Enabled = True
      btnGetProjParams.Enabled = True
      SelectedFile = comboBoxFiles.Text
    End If
  End Sub

  ''' <summary>
  ''' Keeps SelectedFile in step with the combo box text; every file operation reads SelectedFile
  ''' rather than the control.
  ''' </summary>
  Private Sub comboBoxFiles_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles comboBoxFiles.SelectedIndexChanged
    SelectedFile = comboBoxFiles.Text
  End Sub

  Private Sub Memo_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
  End Sub

  Private Sub Memo_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Memo.Clear()
  End Sub

  ''' <summary>
  ''' Closes the project open on channel 0 and puts the buttons back into the no-file state, with
  ''' the file list and voltage usable and the device operations disabled. It is called from the
  ''' open/close toggle, from delete while a file is open, and after reading project parameters.
  ''' </summary>
  Private Sub CloseFile()

    Dim result As tprgResult = tprgResult.resOk
    Dim strResult As String = ""
    Dim rString As String = Space(100)

    statusBar.Items(0).Text = ""
    CloseAfile(0, result, rString)
    strResult = rString.ToString
    Memo.AppendText("CloseAfile Channel: 0-> Result: " + result.ToString + ", Message: " + strResult)
    Memo.AppendText(vbCrLf)
    GroupBox2.Enabled = True
    btnGetFiles.Enabled = True
    btnTargetVoltage.Enabled = True
    btnOpenAFile.Text = "OpenAfile"
    btnEraseDevice.Enabled = False
    btnVerifyAll.Enabled = False
    btnGetFuses.Enabled = False
    btnProgDevice.Enabled = False
    comboBoxFiles.Enabled = True
    btnGetFiles.Enabled = True
    FileisOpen = False
    statusBar.Items(0).Text = " FileOpen: none"
  End Sub

  ''' <summary>
  ''' Works as a toggle. With no file open, it opens SelectedFile and, on resOk, unlocks the device
  ''' operations and locks the file list. With a file open, it closes it through CloseFile.
  ''' </summary>
  Private Sub btnOpenAFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOpenAFile.Click

    Dim result As tprgResult = tprgResult.resOk
    Dim strResult As String = ""
    Dim rString As String = Space(100)

    statusBar.Items(0).Text = ""

    If SelectedFile <> "" Then
      If (FileisOpen = False) Then
        OpenAfile(0, SelectedFile, result, rString)
        strResult = rString.ToString
        Memo.AppendText("OpenAFile Channel: 0 ,'" + SelectedFile + "' -> Result: " + result.ToString + ", Message: " + strResult)
        Memo.AppendText(vbCrLf)
        If (result = tprgResult.resOk) Then
          btnEraseDevice.Enabled = True
          btnProgDevice.Enabled = True
          btnVerifyAll.Enabled = True
          btnGetFuses.Enabled = True
          FileisOpen = True
          btnOpenAFile.Text = "CloseAfile"
          btnGetFiles.Enabled = False
          ' The file list is locked while a project is open, so SelectedFile keeps naming the open
          ' file.
          comboBoxFiles.Enabled = False
          statusBar.Items(0).Text = " FileOpen: " + SelectedFile
        End If
      Else
        CloseFile()
      End If
    Else
      Memo.AppendText("OpenAFile Channel: 0 , ERROR : not File seleted !!")
      Memo.AppendText(vbCrLf)
    End If
  End Sub

  ''' <summary>
  ''' Issues the erase and logs the reply; unlike programming and verification, it does not start
  ''' the status timer.
  ''' </summary>
  Private Sub btnEraseDevice_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEraseDevice.Click

    Dim result As tprgResult = tprgResult.resOk
    Dim strResult As String = ""
    Dim rString As String = Space(100)

    statusBar.Items(0).Text = ""

    EraseDevice(0, result, rString)
    strResult = rString.ToString
    Memo.AppendText("EraseDevice Channel: 0-> Result: " + result.ToString + ", Message: " + strResult)
    Memo.AppendText(vbCrLf)
  End Sub

  ''' <summary>
  ''' Reads the target voltage on channel 0. The integer is in hundredths, so 330 shows as 3.3 Volt
  ''' in the status bar and 0 shows as 0.0 Volt.
  ''' </summary>
  Private Sub btnTargetVoltage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTargetVoltage.Click
    Dim Volt As Int32 = 0
    Dim StrVolt As String = ""
    Dim result As tprgResult = tprgResult.resOk
    Dim strResult As String = ""
    Dim rString As String = Space(100)
    statusBar.Items(0).Text = ""
    GetTargVolt(0, Volt, result, rString)
    strResult = rString.ToString
    If Volt <> 0 Then
      StrVolt = Convert.ToString(Volt / 100) + " Volt "
    Else
      StrVolt = "0.0 Volt "
    End If
    Memo.AppendText("GetTargVolt Channel: 0 , -> Result: " + result.ToString + ", Message: " + strResult + " Volt")
    Memo.AppendText(vbCrLf)
    statusBar.Items(0).Text = StrVolt
  End Sub

  ''' <summary>
  ''' Starts verification and, on resOk, hands progress tracking to the status timer by clearing
  ''' strLast, setting cStatus to cProg and enabling the timer. The start tick is taken before the
  ''' result is checked.
  ''' </summary>
  Private Sub DoVerifyDevice()
    Dim result As tprgResult = tprgResult.resOk
    Dim strResult As String = ""
    Dim rString As String = Space(100)

    statusBar.Items(0).Text = ""

    If FileisOpen = True Then

      VerifyDevice(0, result, rString)
      strResult = rString.ToString
      Memo.AppendText("VerifyDevice Channel: 0-> Result: " + result.ToString + ", Message: " + strResult + vbCrLf)
      Memo.AppendText(vbCrLf)
      StartTime = GetTickCount()
      If result = tprgResult.resOk Then
        strLast = ""
        cStatus = chState.cProg
        TimerProgStatus.Enabled = True
      End If
    Else
      Memo.AppendText("VerifyDevice Channel: 0 , ERROR : no File open !!" + vbCrLf)
    End If
  End Sub

  Private Sub btnVerifyAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnVerifyAll.Click
    DoVerifyDevice()
  End Sub

  ''' <summary>
  ''' Starts programming on channel 0. When the download-over box is ticked, the edSerial text is
  ''' first written over the opened project's data at the address from edDownOverFlash, and a
  ''' failure there stops before programming starts. On resOk the status timer takes over, as in
  ''' DoVerifyDevice.
  ''' </summary>
  Private Sub btnProgDevice_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnProgDevice.Click

    Dim result As tprgResult = tprgResult.resOk
    Dim strResult As String = ""
    Dim rString As String = Space(256)
    Dim sDwnload As String = Space(32)
    Dim baddr As Int32

    statusBar.Items(0).Text = ""
    If FileisOpen = True Then

      If cbDownOverFlash.Checked Then
        ' Val reads the leading number of the text, so "256" and "&H100" both give address 256,
        ' and text that starts with no digits gives 0.
        baddr = Val(edDownOverFlash.Text)
        sDwnload = edSerial.Text
        ' The text is copied into unmanaged memory as single-byte characters, and Length counts
        ' characters, so "A123" sends 4 bytes at baddr without the terminating zero. The block is
        ' freed with FreeHGlobal right after the call.
        Dim pDwnload As IntPtr = Marshal.StringToHGlobalAnsi(sDwnload)
        DownOverBlockF(0, pDwnload, baddr, sDwnload.Length, result, rString)
        Marshal.FreeHGlobal(pDwnload)
        strResult = rString.ToString
        Memo.AppendText("ProgDevice DownOverBlockF is set : 0 -> Result: " + result.ToString + ", Message: " + strResult + vbCrLf)
        If (result <> tprgResult.resOk) Then Exit Sub
      End If

      ProgDevice(0, result, rString)
      strResult = rString.ToString
      Memo.AppendText("ProgDevice Channel: 0-> Result: " + result.ToString + ", Message: " + strResult + vbCrLf)
      StartTime = GetTickCount()
      Memo.AppendText(vbCrLf)
      If result = tprgResult.resOk Then
        strLast = ""
        cStatus = chState.cProg
        TimerProgStatus.Enabled = True
      End If
    Else
      Memo.AppendText("ProgDevice Channel: 0 , ERROR : no File open !!" + vbCrLf)
    End If

  End Sub

  ''' <summary>
  ''' Deletes SelectedFile after a Yes/No confirmation and refreshes the list on resOk. If a file is
  ''' open, it only closes it, so a delete then needs a second click.
  ''' </summary>
  Private Sub btnDeleteFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDeleteFile.Click

    Dim result As tprgResult
    Dim strResult As String = ""
    Dim rString As String = Space(256)

    statusBar.Items(0).Text = ""

    If SelectedFile <> "" Then
      If FileisOpen = False Then

        If MsgBox("Delete file " + SelectedFile, MsgBoxStyle.YesNo, "Question") = MsgBoxResult.Yes Then
          DeleteAfile(0, SelectedFile, result, rString)
          strResult = rString.ToString
          statusBar.Items(0).Text = " FileOpen: " + SelectedFile
          Memo.AppendText("DeleteAfile Channel: 0 ,'" + SelectedFile + "' -> Result: " + result.ToString + ", Message: " + strResult + vbCrLf)
          Memo.AppendText(vbCrLf)
          If result = tprgResult.resOk Then
            ' Reuses the list handler so the combo box and file buttons reflect the deletion.
            btnGetFiles_Click(sender, e)
          End If
        End If
      Else
        CloseFile()
      End If
    Else
      Memo.AppendText("DeleteAfile Channel: 0 , ERROR : not File seleted !!" + vbCrLf)
    End If
  End Sub

  ''' <summary>
  ''' Copies a file chosen on the PC to the programmer and refreshes the file list on resOk. An Exit
  ''' Sub inside Try still runs Finally, so GroupBox1 and the cursor are always restored.
  ''' </summary>
  Private Sub btnDownloadFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDownloadFile.Click

    Dim result As tprgResult
    Dim strResult As String = ""
    Dim rString As String = Space(256)
    Dim sFName As String = ""

    statusBar.Items(0).Text = ""
    ' Polling is stopped so the timer does not query status while the download blocks.
    TimerProgStatus.Enabled = False

    Try
      If (FileisOpen = False) Then
        OpenDialog1.FileName = ""
        If OpenDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
          sFName = OpenDialog1.FileName
          If sFName = "" Then Exit Sub
        Else
          Exit Sub
        End If
      End If

      ' Logs only the file name. InStrRev finds the last backslash, so C:\proj\a.hex gives a.hex,
      ' and a name without one gives position 0 and stays whole.
      Memo.AppendText("DownloadAFile in progress " & Mid(sFName, InStrRev(sFName, "\") + 1, Len(sFName)) + " ....." + vbCrLf)
      GroupBox1.Enabled = False
      ' Disabling the group and pumping messages lets the log line and the disabled state appear
      ' before the blocking download.
      Application.DoEvents()

      Cursor.Current = Cursors.WaitCursor

      DownloadFile(0, sFName, result, rString)
      strResult = rString.ToString
      Memo.AppendText("DownloadAFile Channel: 0 -> Result: " + result.ToString + ", Message: " + strResult + vbCrLf)
      Memo.AppendText(vbCrLf)
      If result = tprgResult.resOk Then
        btnGetFiles_Click(sender, e)
      Else
        Memo.AppendText("DownloadAFile Channel: 0 , ERROR :  File is open !!" + vbCrLf)
      End If
    Finally
      GroupBox1.Enabled = True
      Cursor.Current = Cursors.Default
    End Try
  End Sub

  ''' <summary>
  ''' Asks the library for the parameters of SelectedFile and logs each reply line, numbered from 0
  ''' and stopping one short of the last split entry as in btnGetProgIDs_Click. It then calls
  ''' CloseFile, which resets the buttons to the no-file state.
  ''' </summary>
  Private Sub btnGetProjParams_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGetProjParams.Click

    Dim result As tprgResult
    Dim rString As String = Space(256)
    Dim strBuf As String = "" ' size must be aligned to 'rstring
    Dim i As Integer = 0
    Dim strToken As String = "" 'to get the FirstName
    Dim Splitted As String() 'works with StringSplit function

    statusBar.Items(0).Text = ""

    If SelectedFile <> "" Then
      GetProjParams(0, SelectedFile, result, rString)
      Memo.AppendText("GetProjParams: " + SelectedFile + vbCrLf)
      strBuf = rString.ToString

      'parse the return string
      Splitted = strBuf.Split(vbCrLf.ToCharArray(), StringSplitOptions.RemoveEmptyEntries)
      For i = LBound(Splitted) To UBound(Splitted) - 1
        strToken = "Parm: " + i.ToString + "-> " + Splitted(i)
        Memo.AppendText("   " + strToken + vbCrLf)
      Next
      CloseFile()
    Else
      Memo.AppendText("GetProjParams: no File selected" + vbCrLf)
    End If
  End Sub

  ''' <summary>
  ''' Reads the lock bits, six fuse values and four calibration values through GetFuses and logs
  ''' each in hex. Every variable starts at &amp;HFF, so a value the library leaves untouched shows
  ''' as 0xFF.
  ''' </summary>
  Private Sub DoGetFuses()
    Dim result As tprgResult = tprgResult.resOk
    Dim strResult As String = ""
    Dim rString As String = Space(100)
    Dim LB As Integer = &HFF
    Dim fuse0 As Integer = &HFF
    Dim fuse1 As Integer = &HFF
    Dim fuse2 As Integer = &HFF
    Dim fuse3 As Integer = &HFF
    Dim fuse4 As Integer = &HFF
    Dim fuse5 As Integer = &HFF
    Dim cal0 As Integer = &HFF
    Dim cal1 As Integer = &HFF
    Dim cal2 As Integer = &HFF
    Dim cal3 As Integer = &HFF

    statusBar.Items(0).Text = ""
    If FileisOpen = True Then
      Cursor.Current = Cursors.WaitCursor
      Try
        GetFuses(0, "L"c, LB, result, rString)
        ' Only the first call's result is checked and logged; the later calls reuse result and
        ' rString, so each one overwrites the previous code and text.
        If result <> tprgResult.resOk Then
          strResult = rString.ToString
          Memo.AppendText("GetFuse Channel: 0-> Result: " + Convert.ToString(result) + ", Message: " + strResult + "    , Atmel fuse notation  enabled = 0, disabled = 1 " + vbCrLf)
          Memo.AppendText(vbCrLf)
        End If
        GetFuses(0, "F"c, fuse0, result, rString)
        GetFuses(0, "H"c, fuse1, result, rString)
        GetFuses(0, "E"c, fuse2, result, rString)
        GetFuses(0, "I"c, fuse3, result, rString)
        GetFuses(0, "J"c, fuse4, result, rString)
        GetFuses(0, "K"c, fuse5, result, rString)
        GetFuses(0, "0"c, cal0, result, rString)
        GetFuses(0, "1"c, cal1, result, rString)
        GetFuses(0, "2"c, cal2, result, rString)
        GetFuses(0, "3"c, cal3, result, rString)
        ' X2 pads to at least two hex digits, so 5 prints as 0x05 and values above 255 print with
        ' more digits.
        Memo.AppendText("   Lockbits : 0x" + LB.ToString("X2") + vbCrLf)
        Memo.AppendText("   Fuse0    : 0x" + fuse0.ToString("X2") + vbCrLf)
        Memo.AppendText("   Fuse1    : 0x" + fuse1.ToString("X2") + vbCrLf)
        Memo.AppendText("   Fuse2    : 0x" + fuse2.ToString("X2") + vbCrLf)
        Memo.AppendText("   Fuse3    : 0x" + fuse3.ToString("X2") + vbCrLf)
        Memo.AppendText("   Fuse4    : 0x" + fuse4.ToString("X2") + vbCrLf)
        Memo.AppendText("   Fuse5    : 0x" + fuse5.ToString("X2") + vbCrLf)
        Memo.AppendText("   Cal0     : 0x" + cal0.ToString("X2") + vbCrLf)
        Memo.AppendText("   Cal1     : 0x" + cal1.ToString("X2") + vbCrLf)
        Memo.AppendText("   Cal2     : 0x" + cal2.ToString("X2") + vbCrLf)
        Memo.AppendText("   Cal3     : 0x" + cal3.ToString("X2") + vbCrLf)
      Finally
        Cursor.Current = Cursors.Default
      End Try
    Else
      Memo.AppendText("GetFuse Channel: 0 , ERROR : no File open !!" + vbCrLf)
      Memo.AppendText(vbCrLf)
    End If
  End Sub
  Private Sub btnGetFuses_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGetFuses.Click
    DoGetFuses()
  End Sub


  ''' <summary>
  ''' Polls while an operation runs, and each tick repeats the loop ProgrammersFound times. A
  ''' finished, failed or idle check adds 1 to count, while timeout and unknown codes set it to 999,
  ''' and the timer stops once count reaches ProgrammersFound. With two programmers, a progDone on
  ''' the first pass sets the state to idle and the second pass adds 1 again, so count is 2 and
  ''' polling stops. With ProgrammersFound at 0, the first tick stops the timer.
  ''' </summary>
  Private Sub TimerProgStatus_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerProgStatus.Tick

    Dim result As tprgResult = tprgResult.resOk
    Dim strResult As String = ""
    Dim rString As String = Space(100)
    Dim i As Int32
    Dim count As Int32 = 0

    ' The device group stays locked for the tick and is reopened only by a finishing or error
    ' branch or when polling stops.
    GroupBox2.Enabled = False

    For i = 0 To ProgrammersFound - 1


      If cStatus <> chState.cIdle Then
        ' Every pass queries channel 0, whatever the loop index.
        GetProgStatus(0, result, rString)
        strResult = rString.ToString

        ' Only a status text that differs from the previous one is logged; a repeat prints "*" as
        ' a progress mark. strLast keeps its value across ticks and is cleared when an operation
        ' starts, so its first status is always shown.
        If strLast <> strResult Then
          strLast = strResult

          Select Case result

            Case tprgResult.progDone : 'progammed succesfully finished
              ' GetTickCount is in milliseconds, so 12500 ms between start and end is logged as
              ' 12.5 sec.
              EndTime = GetTickCount()
              Memo.AppendText(vbCrLf & "GetProgStatus >done< :) " + ((EndTime - StartTime) / 1000).ToString + " sec." + vbCrLf)
              ' The target is released only after success; the ReleaseTarget reply replaces result
              ' and strResult.
              ReleaseTarget(0, result, rString)
              strResult = rString.ToString
              Memo.AppendText("ReleaseTarget Channel: 0-> Result: " + result.ToString + ", Message: " + strResult + vbCrLf)
              GroupBox2.Enabled = True
              cStatus = chState.cIdle
              count = count + 1
              statusBar.Items(0).Text = " programming finished"

            Case tprgResult.eraChip 'erase Chip 
              Memo.AppendText(vbCrLf & "GetProgStatus >c< erase Chip" & vbCrLf)

            Case tprgResult.verifyUsrRow 'verify UsrRow 
              Memo.AppendText(vbCrLf & "GetProgStatus >U< verify UserRow" & vbCrLf)

            Case tprgResult.prgUsrRow 'program UsrRow 
              Memo.AppendText(vbCrLf & "GetProgStatus >U< program UserRow" & vbCrLf)

            Case tprgResult.verifyEEp 'verify EEprom 
              Memo.AppendText(vbCrLf & "GetProgStatus >E< verify EEprom" & vbCrLf)

            Case tprgResult.prgEEp 'program EEprom 
              Memo.AppendText(vbCrLf & "GetProgStatus >E< program EEprom" & vbCrLf)

            Case tprgResult.verifyFlash 'verify Flash 
              Memo.AppendText(vbCrLf & "GetProgStatus >V< verify Flash" & vbCrLf)

            Case tprgResult.prgFlash 'program Flash 
              Memo.AppendText(vbCrLf & "GetProgStatus >F< program Flash" & vbCrLf)

            ' Device and file errors end the operation like progDone, but without releasing the
            ' target, and count as one completion.
            Case tprgResult.PwrDownErr, _
              tprgResult.SignatureErr, _
              tprgResult.limitExc, _
              tprgResult.ProtectedErr, _
              tprgResult.NotEmptyErr, _
              tprgResult.VerifyErr, _
              tprgResult.FileErr
              GroupBox2.Enabled = True
              cStatus = chState.cIdle
              count = count + 1
              Memo.AppendText(vbCrLf + "GetProgStatus >Error< " + vbCrLf)

            ' A timeout sets count to 999, so the timer stops at the end of this tick whatever the
            ' programmer count.
            Case tprgResult.progTimeOutErr
              GroupBox2.Enabled = True
              count = 999
              cStatus = chState.cIdle
              Memo.AppendText(vbCrLf + "GetProgStatus >8< communication TimeOut" + vbCrLf)

            ' Any code not listed, such as progIdle or resOk, is logged as an unknown error and
            ' ends polling the same way.
            Case Else
              GroupBox2.Enabled = True
              count = 999
              cStatus = chState.cIdle
              Memo.AppendText(vbCrLf + "GetProgStatus >?< unknown error" + vbCrLf)

          End Select

        Else
          Memo.AppendText("*")
        End If
      Else
        ' An idle channel counts as complete, so after a finish the later passes in the same tick
        ' also add to count.
        count = count + 1
      End If
    Next

    ' Once stopped, the timer stays off until the next program or verify start enables it again.
    If count >= ProgrammersFound Then
      TimerProgStatus.Enabled = False
      GroupBox2.Enabled = True
    End If

  End Sub

#End Region


  ''' <summary>
  ''' Double-clicking the log clears it.
  ''' </summary>
  Private Sub Memo_DoubleClick_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Memo.DoubleClick
    Memo.Clear()
  End Sub
End Class
