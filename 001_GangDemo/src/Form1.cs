/*
 * A Windows Forms front end drives one programmer channel through a native library and logs each
 * step to the Memo box. Most handlers pass a ref status code and a StringBuilder that receives a
 * text message, log both, and enable the buttons for the next step. The usual order is Restart
 * All, GetProgIDs, InitChannel, GetFiles and OpenAFile, then Program, Verify, Erase or ReadFuses.
 * Program and Verify only start a run; a timer then polls GetProgStatus until a done, error or
 * timeout code comes back. The shared fields FileIsOpen, SelectedFile, cStatus and
 * ProgrammersFound tie the handlers together, and the Tokenizer splits the library's
 * CR/LF-separated reply lists.
 */
using System;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows.Forms;

namespace GangDemo
{

 public partial class Form1 : Form
 {
    /// <summary>
    /// Tracks whether a device run is being polled; any value other than cIdle keeps
    /// TimerProgStatus_Tick calling GetProgStatus.
    /// </summary>
    private enum chState
    {
		cIdle = 0,
		cProg = 1,
		cErase = 2,
		cVerify = 3
    };

    /// <summary>
    /// Status codes the library writes through the ref result argument. The enum is marshaled as an
    /// int, so each number here has to match the value the library writes. The handlers test mainly
    /// resOk and progFound, and the timer reacts to progDone, the progress codes, the error group
    /// and progTimeOutErr.
    /// </summary>
    private enum prgResult
	{
      resNone = 0,
      resOk = 1,
      progDone = 2,		/* erfolgreich programmiert           */
      noProg = 3,		/* kein Progger                       */
      progFound = 4,	/* Prog gefunden                      */
      progBusy = 5,		/* Prog belegt                        */
      progDefect = 6,	/* Prog defect                        */
	  progIdle = 7,		/* Prog wartet auf Kommando           */
      progComErr = 8,	/* Kommunikationsfehler vom Prog      */
	  progTimeOutErr = 9, /* Kommunikations-Timeout             */
      PwrDownErr = 10,	/* Versorgungsspgs. im Prog zu niedrig*/	
      PwrSupplyErr = 11,/* fehlende Programmierspannung       */ 
	  SignatureErr = 12,/* Signaturfehler                     */ 
	  invPassword = 13, /* Passwort nicht gestattet           */
	  limitExc = 14,	/* Limit (Verif.) exceed              */
	  eraChip = 15,      // Chip Erase fehlgeschlagen
	  eraFlash = 16,     // Fehler bei Löschen des ProgSpeicher
	  eraEEp = 17,       // Fehler bei Löschen des EEPROM
	  eraUsrRow = 18,    // Fehler bei Löschen der UserSpares
	  ProtectedErr = 19, // Chip ist geschützt
	  NotEmptyErr = 20,  // Chip nicht gelöscht
	  prgFlash = 21,     // Zeigt an der Progger ist am Flashprogrammieren
	  prgEEp = 22,       // Zeigt an der Progger ist am EEproprogrammieren
	  prgUsrRow = 23,	// Zeigt an der Progger ist UserRow  programmieren
	  verifyFlash = 24,  // Zeigt an der Progger ist am Flashverifizieren
	  verifyEEp = 25,     // Zeigt an der Progger ist am EEproverifizieren
	  verifyUsrRow = 26,   // Zeigt an der Progger ist UserRow verifizieren
	  VerifyErr = 27,        // Fehler bei verify s. auch limit
	  dwnLoading = 28,       // zeigt an dass PData in Prog geladen wird
	  ParmErr = 29,          // ungueltige Parameter
	  dwnLoadErrF = 30,       // Fehler beim Laden auf Prog FLASH-Area 
	  dwnLoadErrE = 31,      // Fehler beim Laden auf Prog  EEPROM-Area 
	  dwnLoadErrU = 32,       // Fehler beim Laden auf Prog USR-Area 
	  invFile = 33,          // invalid file error
	  invFName = 34,        // invalid file name
	  FileExist = 35,     // file existent error in Enum
	  FileNotFound = 36,    // file not Found 
	  FileErr = 37,          // file general purposes error
	  FileDwnErr = 38,       // file download error
	  MMCok = 39,				  // mmc card init result
	  MMCprotected = 40,        // mmc card is write protected result
	  MMCnoMedia = 41,       // no card error   
	  MMCmissing = 42,      // mmc card is missing
	  MMCinitFailed = 43,       // card init failed
	  MMCresetFailed = 44,       // reset failed
	  MMCcheckFailed = 45,       // no card check failed
	  MMCnoProg = 46,       // MMC prog system not found
	  MMCprogBusy = 47
    };

//
//-- The available functions from DLL to C#
//
	
    [DllImport("UPP1X_DLL.dll")]
	private static extern void AbortAll();
    /// <summary>
    /// Each library import after AbortAll reports through the same pair of arguments. One is a ref
    /// prgResult status. The other is a StringBuilder that, with CharSet.Ansi, is marshaled as a
    /// writable ANSI buffer the size of its capacity and copied back as the message text.
    /// </summary>
    [DllImport("UPP1X_DLL.dll", CharSet = System.Runtime.InteropServices.CharSet.Ansi)]
    private static extern void GetProgIDs(ref prgResult result, StringBuilder resString);
    [DllImport("UPP1X_DLL.dll", CharSet = System.Runtime.InteropServices.CharSet.Ansi)]
    private static extern void InitChannel(int channel, ref prgResult result, StringBuilder resString);  
    [DllImport("UPP1X_DLL.dll", CharSet = System.Runtime.InteropServices.CharSet.Ansi)]
    private static extern void GetFileNames(int channel, ref prgResult result, StringBuilder resString);
    /// <summary>
    /// FileName is a plain string marshaled in as ANSI; the handlers pass the name taken from the
    /// GetFileNames list.
    /// </summary>
    [DllImport("UPP1X_DLL.dll", CharSet = System.Runtime.InteropServices.CharSet.Ansi )]
    private static extern void OpenAfile(int channel, string FileName, ref prgResult result, StringBuilder resString);
    [DllImport("UPP1X_DLL.dll", CharSet = System.Runtime.InteropServices.CharSet.Ansi)]
    private static extern void DeleteAfile(int channel, string FileName, ref prgResult result, StringBuilder resString);
    [DllImport("UPP1X_DLL.dll", CharSet = System.Runtime.InteropServices.CharSet.Ansi)]
    private static extern void DownloadFile(int channel, string FileName, ref prgResult result, StringBuilder resString);
    [DllImport("UPP1X_DLL.dll", CharSet = System.Runtime.InteropServices.CharSet.Ansi)]
    private static extern void GetProjParams(int channel, string FileName, ref prgResult result, StringBuilder resString);
    [DllImport("UPP1X_DLL.dll", CharSet = System.Runtime.InteropServices.CharSet.Ansi)]
    private static extern void CloseAfile(int channel, ref prgResult result, StringBuilder resString); 
    /// <summary>
    /// Volt is written back through the ref int; the voltage handler divides it by 100 for display.
    /// </summary>
    [DllImport("UPP1X_DLL.dll", CharSet = System.Runtime.InteropServices.CharSet.Ansi)]
    private static extern void GetTargVolt(int channel, ref int Volt, ref prgResult result, StringBuilder resString);
    [DllImport("UPP1X_DLL.dll", CharSet = System.Runtime.InteropServices.CharSet.Ansi)]
    private static extern void EraseDevice(int channel, ref prgResult result, StringBuilder resString);
    [DllImport("UPP1X_DLL.dll", CharSet = System.Runtime.InteropServices.CharSet.Ansi)]
    private static extern void GetProgStatus(int channel, ref prgResult result, StringBuilder resString);
    [DllImport("UPP1X_DLL.dll", CharSet = System.Runtime.InteropServices.CharSet.Ansi)]
    private static extern void ProgDevice(int channel, ref prgResult result, StringBuilder resString);
    [DllImport("UPP1X_DLL.dll", CharSet = System.Runtime.InteropServices.CharSet.Ansi)]
    private static extern void ReleaseTarget(int channel, ref prgResult result, StringBuilder resString);
    [DllImport("UPP1X_DLL.dll", CharSet = System.Runtime.InteropServices.CharSet.Ansi)]
    private static extern void VerifyDevice(int channel, ref prgResult result, StringBuilder resString);
    /// <summary>
    /// selfuse is a single ANSI character that chooses which byte to read, and fuse receives its
    /// value; DoGetFuses passes 'L', 'F', 'H' and so on.
    /// </summary>
    [DllImport("UPP1X_DLL.dll", CharSet = System.Runtime.InteropServices.CharSet.Ansi)]
    private static extern void GetFuses(int channel, char selfuse, ref int fuse, ref prgResult result, StringBuilder resString);
    /// <summary>
    /// PData points at Count bytes of unmanaged memory that the caller allocates and frees; Adr is
    /// passed on exactly as the user typed it. DownOverBlockE and DownOverBlockU take the same
    /// arguments.
    /// </summary>
    [DllImport("UPP1X_DLL.dll", CharSet = System.Runtime.InteropServices.CharSet.Ansi)]
    private static extern void DownOverBlockF(int channel, IntPtr PData,int Adr, int Count, ref prgResult result, StringBuilder resString);
    [DllImport("UPP1X_DLL.dll", CharSet = System.Runtime.InteropServices.CharSet.Ansi)]
    private static extern void DownOverBlockE(int channel, IntPtr PData, int Adr, int Count, ref prgResult result, StringBuilder resString);
    [DllImport("UPP1X_DLL.dll", CharSet = System.Runtime.InteropServices.CharSet.Ansi)]
    private static extern void DownOverBlockU(int channel, IntPtr PData, int Adr, int Count, ref prgResult result, StringBuilder resString);
    /// <summary>
    /// Takes the frequency in hertz and the duration in milliseconds, and blocks until the tone
    /// ends.
    /// </summary>
    [DllImport("kernel32.dll")]
    public static extern bool Beep(int Frequenz, int Dauer);
    /// <summary>
    /// Returns milliseconds since system start and is used to time a run; the value is widened to
    /// long in StartTime and EndTime.
    /// </summary>
    [DllImport("kernel32.dll")] private static extern uint GetTickCount();
	/// <summary>
	/// Walks a CR/LF-separated reply one line at a time. The blank entries that "\r\n" pairs would
	/// produce are dropped by the split, and a null string yields zero tokens.
	/// </summary>
	public class Tokenizer
	{
	    private string m_TotalStr;
	    private string[] m_SplittedStr;
	    private int m_Index;
        private char [] delimiters = {'\r', '\n'};
	    public Tokenizer(string str)
		{
		    m_TotalStr =  str;
		    if(str == null)
			    m_SplittedStr = new string[0];
		    else 
                m_SplittedStr = str.Split(delimiters, StringSplitOptions.RemoveEmptyEntries);
			// The index starts one before the first token, so the first NextToken call returns
			// element 0.
			m_Index = -1;
		}
	    public void Reset()
		{
			m_Index = -1;
		}
	    public bool HasMoreTokens()
		{
			// NextToken calls this after it increments m_Index, and there it means the index is
			// still inside the array; with 3 tokens, indexes 0 to 2 pass.
			return CountTokens() > m_Index;
		}
		public int CountTokens()
		{
			return m_SplittedStr.Length;
		}
		public string NextToken()
		{
			// The index advances first, and null is returned once it passes the last token. The
			// callers loop CountTokens times, so each of their calls lands on a real entry.
			m_Index++;
            if (HasMoreTokens())
            {
                string retstr = m_SplittedStr[m_Index];
                if (retstr == "")
                    return NextToken();
                else
                    return retstr;
            }
            return null;
		}
    }
	/// <summary>
	/// Number of programmers counted by the last GetProgIDs call; it bounds the status loop and the
	/// finished test in TimerProgStatus_Tick.
	/// </summary>
	int ProgrammersFound = 0;
    /// <summary>
    /// Name taken from the file combo box; the open, delete and project-parameter handlers treat an
    /// empty string as no file chosen.
    /// </summary>
    string SelectedFile;
    /// <summary>
    /// True between a successful OpenAfile and CloseFile. Program, Verify and ReadFuses refuse to
    /// run without it. Download refuses to run while it is set, and delete closes the file instead.
    /// </summary>
    bool FileIsOpen = false;
    /// <summary>
    /// Holds the previous status message between ticks so an unchanged status is printed only as a
    /// progress mark; each run starts it as "." so its first real message is shown in full.
    /// </summary>
    string strLast = ".";
    /// <summary>
    /// Set to cProg when a program or verify run starts, and back to cIdle on done, error, timeout
    /// or Restart All.
    /// </summary>
    chState cStatus = chState.cIdle;
	/// <summary>
	/// Tick counts in milliseconds taken at run start and on progDone; their difference divided by
	/// 1000 gives whole seconds.
	/// </summary>
	long StartTime;  long EndTime;

// Hier beginnt der Windows Prog Code 

    public Form1() { InitializeComponent(); }

    /// <summary>
    /// Starts with every button except Restart All disabled, so Restart All is the first action
    /// available. GetProgIDs is already disabled in the designer. groupBox4 holds no buttons, so it
    /// is switched off as a whole.
    /// </summary>
    private void Form1_Shown(object sender, EventArgs e)
    {	DisableButtons(groupBox1); DisableButtons(groupBox2); 
        DisableButtons(groupBox3); groupBox4.Enabled = false;
        toolTip1.SetToolTip(groupBox4, "patch x-bytes while  ProgAll ");
    }

    /// <summary>
    /// Touches only Button controls placed directly in the box; nested group boxes are skipped
    /// rather than walked. The button named btnAbortAll is never disabled, so the user can always
    /// restart.
    /// </summary>
    private void DisableButtons(GroupBox grp)
    {
        for (int cnt = 0; cnt < grp.Controls.Count; ++cnt)
        {
            Button btn = grp.Controls[cnt] as Button;
            if (btn != null)
                if (btn.Name != "btnAbortAll") btn.Enabled = false;
        }
    }

    /// <summary>
    /// Same walk as DisableButtons but setting Enabled to true; nested boxes and btnAbortAll are
    /// again left alone.
    /// </summary>
    private void EnableButtons(GroupBox grp)
    {
        for (int cnt = 0; cnt < grp.Controls.Count; ++cnt)
        {
            Button btn = grp.Controls[cnt] as Button;
            if (btn != null)
                if (btn.Name != "btnAbortAll") btn.Enabled = true;
        }
    }

    /// <summary>
    /// The combo box text becomes the file that every later file call names.
    /// </summary>
    private void comboBoxFiles_SelectedIndexChanged(object sender, EventArgs e)
    {
        SelectedFile = comboBoxFiles.Text;
    }

    /// <summary>
    /// Resets both the form and the library to the starting state: it clears the log, the file list
    /// and the open flag, stops polling, disables the buttons and calls AbortAll. It then enables
    /// only GetProgIDs, so the sequence starts over.
    /// </summary>
    private void btnAbortAll_Click(object sender, EventArgs e)
    {
        Application.UseWaitCursor = true;
        try
        {
            // Clearing the run state means any later tick counts this channel as finished instead
            // of polling it.
            cStatus = chState.cIdle;

            Memo.Clear();
            comboBoxFiles.IntegralHeight = false;
            comboBoxFiles.Items.Clear();
            comboBoxFiles.Text = "";
            FileIsOpen = false;
            statusBar.Items[0].Text = "";
            TimerProgStatus.Enabled = false;
            DisableButtons(groupBox1); DisableButtons(groupBox2); 
            DisableButtons(groupBox3); DisableButtons(groupBox4);
            // groupBox2 is disabled as a container too, so its combo box stays unusable until
            // InitChannel reports progFound.
            groupBox2.Enabled = false;
            btnOpenAFile.Text = "OpenAfile";
            Memo.AppendText("AbortAll():" + "\r\n");
            // Lets the cleared log and the new line paint before AbortAll runs synchronously on
            // the UI thread.
            Application.DoEvents();
            AbortAll();

            btnGetProgIDs.Enabled = true;
        }
        finally
        {
            Application.UseWaitCursor = false;
        }
    }

    /// <summary>
    /// Asks the library for the attached programmers, logs one line per reply line and stores the
    /// count in ProgrammersFound. InitChannel is enabled only when at least one programmer was
    /// counted.
    /// </summary>
    private void btnGetProgIds_Click(object sender, EventArgs e)
    { prgResult result = prgResult.resNone; int ix = 0; bool SkipFirst = false;
        string resStr = " "; string strPart = " ";
	    statusBar.Items[0].Text = "";
        StringBuilder progResult = new StringBuilder(500);
        GetProgIDs(ref result, progResult);
        resStr = progResult.ToString();
        Tokenizer strparts = new Tokenizer(resStr); ProgrammersFound = 0;
        for (ix = 0; ix < strparts.CountTokens(); ix++)
		{
 	        string splittedStr = strparts.NextToken();
            // A line longer than 15 characters, other than the first, is logged as a continuation
            // with only "->" and flags one item to be subtracted from the count.
            if (splittedStr.Length > 15 && ix > 0)
            {   SkipFirst = true;
                strPart = "->" + splittedStr;
            }
            else
                strPart = "Device: " + Convert.ToString(ix) + "->" + splittedStr;
            Memo.AppendText("GetProgIDs: " + strPart + "\r\n");
		}        
        // After the loop, ix equals the token count. For example, lines "P1" and a 20-character
        // line give ix = 2; SkipFirst becomes true and the count drops to 1. Only one is
        // subtracted, however many long lines appear.
        if (SkipFirst) ix--; // leider hier weil by delfault n+1 Items gefunden werden,falls ein einzelner Programmer gefunden wird

        statusBar.Items[0].Text = " Devices found " + Convert.ToString(ix);
        Memo.AppendText("GetProgIDs: Devices found " + Convert.ToString(ix) + "\r\n");
        if (ix > 0) btnInitChannel.Enabled = true;
        ProgrammersFound = ix;
    }
	
	/// <summary>
	/// Opens channel 0. Only a progFound result unlocks the file list, target voltage, download and
	/// the patch box; any other result is just logged.
	/// </summary>
	private void btnInitChannel_Click(object sender, EventArgs e)
	{ prgResult result = prgResult.resNone;
	  string resStr = " ";
      statusBar.Items[0].Text = "";
      StringBuilder progResult = new StringBuilder(100);
	  InitChannel( 0, ref result, progResult);
      resStr = progResult.ToString();
		  Memo.AppendText("Initchannel Channel: 0-> Result: " + result + ", Message: " + resStr + "\r\n");
		  if (result == prgResult.progFound)
		  {  groupBox2.Enabled = true;
			 btnGetFiles.Enabled= true;
             btnTargetVoltage.Enabled= true;
             btnDownloadFile.Enabled= true;
			 groupBox4.Enabled= true;
		  }
	}
	
	/// <summary>
	/// Reloads the file list from the programmer. The list and SelectedFile are cleared first, so a
	/// failed call leaves nothing selected and the delete button disabled.
	/// </summary>
	private void btnGetFiles_Click(object sender, EventArgs e)
	{ prgResult result = prgResult.resNone; int ix = 0;
	  string resStr = " ";
      statusBar.Items[0].Text = "";
      StringBuilder progResult = new StringBuilder(500);
	  
	   comboBoxFiles.Items.Clear();
	   btnDeleteFile.Enabled = false; 
	   comboBoxFiles.Text = "";
	   SelectedFile = "";

	   GetFileNames(0, ref result, progResult);
	   resStr = progResult.ToString();
	   Memo.AppendText("GetFileNames Channel: 0-> Result: " + result + "\r\n");
	   // ix is counted only inside this block. When the result is not resOk, or the reply has no
	   // lines, ix stays 0 and the enabling block below is skipped.
	   if (result == prgResult.resOk)
	   {
         Tokenizer strparts = new Tokenizer(resStr);
            for (ix = 0; ix < strparts.CountTokens(); ix++)
            {
                String splittedStr = strparts.NextToken();
                  comboBoxFiles.Items.Add(splittedStr);
                  Memo.AppendText("GetFileNames Channel: 0, Place: " + Convert.ToString(ix) + " -> " + splittedStr + "\r\n");
            }
	   }
	   if (ix > 0 ) 
	   {
	      comboBoxFiles.Enabled = true;
          statusBar.Items[0].Text = "Files found: " + Convert.ToString(ix);
	      // Selecting index 0 fires SelectedIndexChanged, which already copies the text into
	      // SelectedFile; the line after sets the same value directly.
	      comboBoxFiles.SelectedIndex = 0;
	      btnOpenAFile.Enabled = true;
	      btnDeleteFile.Enabled = true;
          btnGetProjParams.Enabled = true;
	      SelectedFile = comboBoxFiles.Text;
	   }
	}
	
	/// <summary>
	/// Closes the open file on the library side and puts the buttons back in the state they have
	/// after a list load. The device actions are disabled, the list and GetFiles are usable again
	/// and FileIsOpen is cleared. The flag and buttons are reset whatever result CloseAfile
	/// returns.
	/// </summary>
	private void CloseFile()
	{  prgResult result = prgResult.resNone;
	   string resStr = " ";
       statusBar.Items[0].Text = "";
       StringBuilder progResult = new StringBuilder(100);
       CloseAfile(0, ref result, progResult);
	   resStr = progResult.ToString();
	   Memo.AppendText("CloseAfile Channel: 0-> Result: " + result + ", Message: " + resStr + "\r\n");

       groupBox2.Enabled = true;
	   btnGetFiles.Enabled = true;
	   btnTargetVoltage.Enabled = true;
	   btnOpenAFile.Text = "OpenAfile";
	   btnEraseDevice.Enabled = false; 
	   btnVerifyAll.Enabled = false; 
	   btngetFuses.Enabled = false; 
	   btnProgDevice.Enabled = false; 
	   comboBoxFiles.Enabled = true;
	   btnGetFiles.Enabled = true; 
	   FileIsOpen = false;
	   statusBar.Items[0].Text = " FileOpen: none";
    }
	
	/// <summary>
	/// Toggles between open and close. With no file open, it opens SelectedFile; on resOk it
	/// enables the device actions, relabels itself CloseAfile and locks the file list so the open
	/// file cannot change underneath. With a file open, it calls CloseFile.
	/// </summary>
	private void btnOpenAFile_Click(object sender, EventArgs e)
	{ prgResult result = prgResult.resNone;
	  string resStr = " ";
      statusBar.Items[0].Text = "";
      StringBuilder progResult = new StringBuilder(100);
       if (SelectedFile != "")
	   {  if (!FileIsOpen)
	      {
	          OpenAfile(0, SelectedFile, ref result, progResult);
			  resStr = progResult.ToString();
			  statusBar.Items[0].Text = " FileOpen: " + SelectedFile;
			  Memo.AppendText("OpenAFile Channel: 0 ,'" + SelectedFile + "' -> Result: " + result + ", Message: " + resStr + "\r\n");
	          if (result == prgResult.resOk)
	          {  btnEraseDevice.Enabled = true; 
	             btnProgDevice.Enabled = true;
	             btnVerifyAll.Enabled = true;
	             btngetFuses.Enabled = true;
	             FileIsOpen = true;
	             btnOpenAFile.Text = "CloseAfile";
                 btnGetFiles.Enabled = false;
                 comboBoxFiles.Enabled = false;
		 	  }
		  } else
		  {  CloseFile();
		  }
	   } else
	   {  Memo.AppendText("OpenAFile Channel: 0 , ERROR : not File seleted !!\r\n");
	   }
	}
	
	/// <summary>
	/// Reads the target voltage of channel 0, showing the scaled number in the status bar and the
	/// library message in the log. Zero is written out as "0.0 Volt" because the division path
	/// would print just "0".
	/// </summary>
	private void btnTargetVoltage_Click(object sender, EventArgs e)
	{ prgResult result = prgResult.resNone; int Voltage = 0;
	  string resStr = " "; string outStr;
      statusBar.Items[0].Text = "";
      StringBuilder progResult = new StringBuilder(100);
	  GetTargVolt(0, ref Voltage, ref result, progResult);
	  resStr = progResult.ToString();
	  // Voltage is in hundredths of a volt: 330 gives 3.3.
	  if (Voltage != 0) 
	    outStr = Convert.ToString(Voltage / 100.0) + " Volt "; 
	  else
		outStr = "0.0 Volt ";
	   Memo.AppendText("GetTargVolt Channel: 0 , -> Result: " + result + ", Message: " + resStr + " Volt\r\n");
	   statusBar.Items[0].Text = outStr;
	  }
	
	/// <summary>
	/// Starts an erase on channel 0 and only logs the result; unlike Program and Verify, it does
	/// not start status polling.
	/// </summary>
	private void btnEraseDevice_Click(object sender, EventArgs e)
	{ prgResult result = prgResult.resNone;
	  string resStr = " ";
	  statusBar.Items[0].Text = "";
      StringBuilder progResult = new StringBuilder(100);
	  EraseDevice(0, ref result, progResult);
      resStr = progResult.ToString();
	  Memo.AppendText("EraseDevice Channel: 0-> Result: " + result + ", Message: " + resStr + "\r\n");
    }

    /// <summary>
    /// Starts a verify of the open file. On resOk it takes StartTime, resets strLast and sets
    /// cStatus, so TimerProgStatus_Tick follows the run.
    /// </summary>
    private void DoVerifyDevice()
    {
        prgResult result = prgResult.resNone;
        string resStr = " ";
        statusBar.Items[0].Text = "";
        StringBuilder progResult = new StringBuilder(100);
        if (FileIsOpen)
        {
            VerifyDevice(0, ref result, progResult);
            resStr = progResult.ToString();
            Memo.AppendText("VerifyDevice Channel: 0-> Result: " + result + ", Message: " + resStr + "\r\n");
            if (result == prgResult.resOk)
            {
                StartTime = GetTickCount();
                strLast = ".";
                cStatus = chState.cProg;
                TimerProgStatus.Enabled = true;
            }
        }
        else Memo.AppendText("VerifyDevice Channel: 0 , ERROR : no File open !!\r\n");
    }
	
	/// <summary>
	/// Starts programming the open file. When the patch box is checked, the edSerial text is first
	/// sent with DownOverBlockF to the address in edDownOverFlash, and ProgDevice runs only if that
	/// call returned resOk. A successful ProgDevice starts polling the same way DoVerifyDevice
	/// does.
	/// </summary>
	private void btnProgDevice_Click(object sender, EventArgs e)
	{ prgResult result = prgResult.resNone;
	  string resStr = ""; string DwnStr = "";
	  statusBar.Items[0].Text = "";
      StringBuilder progResult = new StringBuilder(100);
	  if (FileIsOpen)
	  { if (cbDownOverFlash.Checked) 
		{ int addr;
		  // The address is parsed as a decimal int, so the default "2000" means 2000, not 0x2000.
		  // Text that does not parse stops the handler here, before anything is sent.
		  if (!int.TryParse(edDownOverFlash.Text, out addr))
		  {  Memo.AppendText("ProgDevice DownOverBlockF Addr: '" + edDownOverFlash.Text + "' ERROR : no number !!\r\n");
		     return;
		  }
		  DwnStr = edSerial.Text;
          // The string is copied to unmanaged ANSI memory and Count is its length, so the default
          // "12345678" sends 8 bytes. The block is freed right after the call, before the result
          // is checked.
          IntPtr DownPointer = Marshal.StringToHGlobalAnsi(DwnStr);
		  DownOverBlockF(0, DownPointer, addr, DwnStr.Length, ref result, progResult);
		  Marshal.FreeHGlobal(DownPointer);
		  resStr = progResult.ToString();
		  Memo.AppendText("ProgDevice DownOverBlockF is set : 0 -> Result: " + result + ", Message: " + resStr + "\r\n");
		  if (result != prgResult.resOk) 
			  return;
		}
        // result and progResult are reused here, so the ProgDevice outcome replaces the values
        // from the patch call.
        ProgDevice(0, ref result, progResult);
        resStr = progResult.ToString();
        Memo.AppendText("ProgDevice Channel: 0-> Result: " + result + ", Message: " + resStr + "\r\n");
        if (result == prgResult.resOk)
        {
            StartTime = GetTickCount();
            strLast = ".";
            cStatus = chState.cProg;
            TimerProgStatus.Enabled = true;
        }
	  } else
	  {  Memo.AppendText("ProgDevice Channel: 0 , ERROR : no File open !!\r\n");
	  }
	}
		
	private void btnVerifyAll_Click(object sender, EventArgs e)
	{ 
	  DoVerifyDevice();
	}

    /// <summary>
    /// Deletes SelectedFile from the programmer after a Yes/No confirmation, and on resOk reloads
    /// the list through btnGetFiles_Click. While a file is open, the button does not delete; it
    /// closes the file instead.
    /// </summary>
    private void btnDeleteFile_Click(object sender, EventArgs e)
    { prgResult result = prgResult.resNone;
	  string resStr = " ";
      statusBar.Items[0].Text = "";
      StringBuilder progResult = new StringBuilder(100);
       if (SelectedFile != "")
       {
          if (!FileIsOpen)
          {
			 DialogResult res;	 
			 res = MessageBox.Show("Delete file " + SelectedFile, "Question", MessageBoxButtons.YesNo);
			 if (res == DialogResult.Yes) 
			 {
	            DeleteAfile(0, SelectedFile, ref result, progResult);
				resStr = progResult.ToString();
				statusBar.Items[0].Text = " FileOpen: " + SelectedFile;
				Memo.AppendText("DeleteAfile Channel: 0 ,'" + SelectedFile + "' -> Result: " + result + ", Message: " + resStr + "\r\n");
				if (result == prgResult.resOk)
				{
    				 btnGetFiles_Click(sender, e);
				}
			 }
          }
          else
          {
              CloseFile();
          }
       }
       else
       {
           Memo.AppendText("DeleteAfile Channel: 0 , ERROR : not File seleted !!\r\n");
       }			
	}
	
	/// <summary>
	/// Sends a file from the PC to the programmer's card. It stops status polling and refuses while
	/// a file is open. During the blocking DownloadFile call it disables groupBox1 and shows a wait
	/// cursor; the finally block restores both, also after a cancelled dialog or the early return.
	/// </summary>
	private void btnDownloadFile_Click(object sender, EventArgs e)
	{ prgResult result = prgResult.resNone;
	  string resStr = " ";
      string pathandname = " ";
      statusBar.Items[0].Text = "";
      StringBuilder progResult = new StringBuilder(100);
      TimerProgStatus.Enabled = false;
	  try
	  {
          if (!FileIsOpen)
          {
              OpenDialog1.FileName = "";
              if (OpenDialog1.ShowDialog() == DialogResult.OK)
              {
                  pathandname = OpenDialog1.FileName;
                  if (pathandname == "") return;
                  // Logs only the part after the last backslash: "C:\data\a.hex" gives "a.hex",
                  // and a path without a backslash is shown whole because LastIndexOf returns -1.
                  // The search starts at the second-to-last character, so a trailing backslash is
                  // not counted.
                  Memo.AppendText("DownloadAFile in progress " + pathandname.Substring(pathandname.LastIndexOf("\\",pathandname.Length-2) + 1) + " .....\r\n");
                  groupBox1.Enabled = false;
                  Application.UseWaitCursor = true;
                  // Lets the disabled box, the cursor and the log line paint before the call
                  // blocks the UI thread.
                  Application.DoEvents();
                  DownloadFile(0, pathandname, ref result, progResult);
                  resStr = progResult.ToString();
                  Memo.AppendText("DownloadAFile Channel: 0 -> Result: " + result + ", Message: " + resStr + "\r\n");
                  Beep(1000, 500);
                  if (result == prgResult.resOk)
                  {
                      btnGetFiles_Click(sender, e);
                  }
              }
          }
          else
          {
              Memo.AppendText("DownloadAFile Channel: 0 , ERROR :  File is open !!\r\n");
          }			
	  }
	  finally
	  {
	      groupBox1.Enabled = true;
	      Application.UseWaitCursor = false;
      }
	}
	
	/// <summary>
	/// Reads the lock byte, six fuse bytes and four calibration bytes of the open device, one
	/// GetFuses call each, and prints them as hex. Only the first call's result and message are
	/// logged; the later calls overwrite them without logging.
	/// </summary>
	private void DoGetFuses()
	{ prgResult result = prgResult.resNone; 
	  // Each value starts at 255, so any byte the library leaves unwritten prints as 0xFF.
	  int lockbits = 255; int fuse0 = 255; int fuse1 = 255; int fuse2 = 255; 
	  int fuse3 = 255; int fuse4 = 255; int fuse5 = 255; int cal0 = 255; 
  	  int cal1 = 255; int cal2 = 255; int cal3 = 255;
	  string resStr = " ";

      statusBar.Items[0].Text = "";
      StringBuilder progResult = new StringBuilder(100);
      if (FileIsOpen)
	  {	
		// Cursor.Current shows the wait cursor only until the UI thread next processes messages;
		// the finally block restores it even if a call throws.
		Cursor.Current = Cursors.WaitCursor;
		try
	    {	
	        GetFuses(0, 'L', ref lockbits, ref result, progResult);
		    resStr = progResult.ToString();
		    Memo.AppendText("GetFuse Channel: 0-> Result: " + result + ", Message: " + resStr + "    , Atmel fuse notation  enabled = 0, disabled = 1 \r\n");
		    GetFuses(0, 'F', ref fuse0, ref result, progResult);
		    GetFuses(0, 'H', ref fuse1, ref result, progResult);
		    GetFuses(0, 'E', ref fuse2, ref result, progResult);
		    GetFuses(0, 'I', ref fuse3, ref result, progResult);
		    GetFuses(0, 'J', ref fuse4, ref result, progResult);
		    GetFuses(0, 'K', ref fuse5, ref result, progResult);
		    GetFuses(0, '0', ref cal0, ref result, progResult);
		    GetFuses(0, '1', ref cal1, ref result, progResult);
		    GetFuses(0, '2', ref cal2, ref result, progResult);
		    GetFuses(0, '3', ref cal3, ref result, progResult);
		    // X2 pads to at least two upper-case hex digits: 5 prints 0x05 and 171 prints 0xAB.
		    Memo.AppendText("   Lockbits\t : 0x" + lockbits.ToString("X2") + "\r\n");
		    Memo.AppendText("   Fuse0\t\t : 0x" + fuse0.ToString("X2") + "\r\n");
		    Memo.AppendText("   Fuse1\t\t : 0x" + fuse1.ToString("X2") + "\r\n");
		    Memo.AppendText("   Fuse2\t\t : 0x" + fuse2.ToString("X2") + "\r\n");
		    Memo.AppendText("   Fuse3\t\t : 0x" + fuse3.ToString("X2") + "\r\n");
		    Memo.AppendText("   Fuse4\t\t : 0x" + fuse4.ToString("X2") + "\r\n");
		    Memo.AppendText("   Fuse5\t\t : 0x" + fuse5.ToString("X2") + "\r\n");
		    Memo.AppendText("   Cal0\t\t : 0x" + cal0.ToString("X2") + "\r\n");
		    Memo.AppendText("   Cal1\t\t : 0x" + cal1.ToString("X2") + "\r\n");
		    Memo.AppendText("   Cal2\t\t : 0x" + cal2.ToString("X2") + "\r\n");
		    Memo.AppendText("   Cal3\t\t : 0x" + cal3.ToString("X2") + "\r\n");
		}
        finally
		{
            Cursor.Current = Cursors.Default;
        }

      } else
	  {  Memo.AppendText("GetFuse Channel: 0 , ERROR : no File open !!\r\n");
	  }
    }

    /// <summary>
    /// Lists the parameters of SelectedFile, one reply line each. It then calls CloseFile whatever
    /// the result, which clears FileIsOpen and disables the device buttons.
    /// </summary>
    private void btnGetProjParams_Click(object sender, EventArgs e)
    { prgResult result = prgResult.resNone; string resStr = "";
       string strPart = "";
       statusBar.Items[0].Text = "";
       StringBuilder progResult = new StringBuilder(512);
       char[] delimiters = { '\r', '\n' };
       if (SelectedFile != "")
       {   GetProjParams(0, SelectedFile, ref result, progResult);
           resStr = progResult.ToString();
           Memo.AppendText("GetProjParams: " + SelectedFile + "\r\n");
           string[] strparts = resStr.Split(delimiters, StringSplitOptions.RemoveEmptyEntries);
           for (int ix = 0; ix < strparts.Length; ix++)
           {   strPart = "Parm: " + Convert.ToString(ix) + "-> " + strparts[ix];
               Memo.AppendText("   " + strPart + "\r\n");
           }
           CloseFile();
       }
       else Memo.AppendText("GetProjParams: no File selected\r\n");
    }

    private void btngetFuses_Click(object sender, EventArgs e)
    {DoGetFuses();}
	
	/// <summary>
	/// Runs on each timer tick while polling, every 150 ms as set in the designer. It loops
	/// ProgrammersFound times; each pass queries channel 0 while cStatus is not idle and counts
	/// done, failed or idle passes in finished. Once finished reaches ProgrammersFound, the timer
	/// stops and groupBox2 is enabled again. With ProgrammersFound at 0, the loop does nothing and
	/// the first tick stops the timer.
	/// </summary>
	private void TimerProgStatus_Tick(object sender, EventArgs e)
	{  prgResult result = prgResult.resNone;
		string resStr = " ";
        statusBar.Items[0].Text = "";
        StringBuilder progResult = new StringBuilder(100);
        int finished = 0;
        // The file and device buttons stay disabled while a run is polled, so no second command
        // can start mid-run.
        groupBox2.Enabled = false;
		for (int actChan = 0; actChan < ProgrammersFound; actChan++)
		{
	     if (cStatus != chState.cIdle)
	     {
	       GetProgStatus(0, ref result, progResult);
		   resStr = progResult.ToString();
		   // A message equal to the previous one prints only "*", so a long phase shows as a row
		   // of stars instead of repeated text.
		   if (strLast != resStr) 
			{   
				switch (result)
				{   
					case prgResult.progDone:
						    EndTime = GetTickCount();
	                        Beep(2000, 100);
							// Whole seconds by integer division: a run of 12,345 ms prints 12 sec.
							Memo.AppendText("\r\nGetProgStatus >done< :) " + Convert.ToString((EndTime - StartTime) / 1000) + " sec. \r\n");
							// On success the target is released before the channel is marked idle.
							// resStr then holds the release message, which becomes strLast.
							ReleaseTarget(0, ref result, progResult);
							resStr = progResult.ToString();
						    Memo.AppendText("ReleaseTarget Channel: 0-> Result: " + result + ", Message: " + resStr + "\r\n");
							groupBox2.Enabled = true;
							cStatus = chState.cIdle;
							finished += 1;
							statusBar.Items[0].Text = " programming finished";
							break;
                  case prgResult.eraChip:
                        Memo.AppendText("\r\nGetProgStatus >c< erase Chip\r\n");
                        break;
                  case prgResult.verifyUsrRow:
                        Memo.AppendText("\r\nGetProgStatus >U< verify UserRow \r\n");
                        break;
                  case prgResult.prgUsrRow:
                        Memo.AppendText("\r\nGetProgStatus >U< program UserRow \r\n");
                        break;
                  case prgResult.verifyEEp:
                        Memo.AppendText("\r\nGetProgStatus >E< verify EEprom \r\n");
                        break;
                  case prgResult.prgEEp:
                        Memo.AppendText("\r\nGetProgStatus >E< program EEprom \r\n");
                        break;
                  case prgResult.verifyFlash:
                        Memo.AppendText("\r\nGetProgStatus >V< verify Flash \r\n");
                        break;
                  case prgResult.prgFlash:
                        Memo.AppendText("\r\nGetProgStatus >F< program Flash\r\n");
                        break;
					// Each of these errors ends the run like progDone, but without ReleaseTarget,
					// and three beeps mark the failure.
					case prgResult.PwrDownErr:
					case prgResult.SignatureErr:
					case prgResult.limitExc:
					case prgResult.ProtectedErr:
					case prgResult.NotEmptyErr:
					case prgResult.VerifyErr:
					case prgResult.FileErr:
						    groupBox2.Enabled = true;
							cStatus = chState.cIdle;
							finished += 1;
							Memo.AppendText("\r\nGetProgStatus >Error< \r\n");
	                        Beep(1000, 500); Beep(500, 100); Beep(1000, 500);
							break;
					case prgResult.progTimeOutErr:
						    groupBox2.Enabled = true;
							// 999 makes the finished test below pass for any ProgrammersFound up
							// to 999, so the timer stops on this tick.
							finished = 999;
							cStatus = chState.cIdle;
							Memo.AppendText("\r\nGetProgStatus >8< communication TimeOut\r\n");
							break;
					// Other codes, for example progBusy, leave the state unchanged, and polling
					// continues.
					default:  break;
				}     
			} else
			{
			  Memo.AppendText("*");
			}
			// strLast is stored in the star case too, so the next comparison always uses the
			// newest message.
			strLast = resStr;
	     }
	     else
  	       finished += 1;
	    }
	    if (finished >= ProgrammersFound)
	    {
			TimerProgStatus.Enabled = false;
			groupBox2.Enabled = true;	
		}
	}

    /// <summary>
    /// Double-clicking the log clears it and the status text; the run state and timer are left
    /// alone.
    /// </summary>
    private void Memo_DoubleClick(object sender, EventArgs e)
    {
        Memo.Clear();
        statusBar.Items[0].Text = "";
    }

    /// <summary>
    /// BeginInvoke posts SetSelection to run after the current append has finished, so the caret
    /// move sees the final text length.
    /// </summary>
    private void Memo_TextChanged(object sender, EventArgs e)
    {
        //this is to make sure that the appending of a Line does not jump
        this.BeginInvoke((MethodInvoker) delegate { SetSelection(); });
    }

    private void SetSelection()
    {
        //this is to select the current line
        Memo.SelectionStart = Memo.Text.Length;

        //this is to scroll to the caret
        Memo.ScrollToCaret();
    }

    private void toolTip1_Popup(object sender, PopupEventArgs e)
    {

    }

 }
}
