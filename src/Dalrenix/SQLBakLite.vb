' Backs up SQL Server databases from a Windows Forms window. It reads the server, database and
' encrypted credentials from the registry and the other options from CFG.XML. It runs BACKUP
' DATABASE into a .bak file, can pack that file into a Zip (SharpCompress) or RAR (external
' WinRAR) archive, delete the .bak, copy the result to a second folder, purge old files there and
' mail a status table. Exe_Bak and Exe_BakDbAdc drive this pipeline, passing file names and
' success flags between steps through ByRef arguments. Each settings field mirrors a property of
' _Cfg; every control handler updates both and then calls Scr_Mdo. With the -B argument the whole
' run happens inside Load, and errors go to the event log instead of message boxes.
#Region "Imports"

Imports System.Data.SqlClient
Imports System.Data
Imports System.Reflection
Imports System.Text
Imports SharpCompress
Imports SharpCompress.Common
Imports SharpCompress.Writers
Imports System.IO
Imports NLog

#End Region

Public Class SQLBakLite

#Region "Enum"
	
	''' <summary>
	''' SQL keeps the .bak as it is, with no archive; Zip and RAR compress it.
	''' </summary>
	Public Enum FmtComp
		SQL
		Zip
		RAR
	End Enum
	
	''' <summary>
	''' Every member except NA equals its release year, so versions can be compared numerically, as
	''' with VerSQL.SQL2008; NA is 0 and is used for any major version that SQLVer_Obt does not map.
	''' </summary>
	Public Enum VerSQL
		NA
		SQL2000 = 2000
		SQL2005 = 2005
		SQL2008 = 2008
		SQL2012 = 2012
	End Enum
	
#End Region
	
#Region "Variables"

	''' <summary>
	''' Holds the persisted settings. Cfg_Crg replaces this instance with the one read from
	''' _NomArchCFG, and Cfg_Grd writes it back.
	''' </summary>
	Private _Cfg As New Cfg
	Private _EsBrrBak As Boolean = False
	Private _Logger As NLog.Logger = NLog.LogManager.GetCurrentClassLogger()
	Private _FmtComp As FmtComp = FmtComp.Zip
	Private _EsCopA As Boolean = False
	Private _FldrCopA As String
	Private _EsAnxFchNom As Boolean = False
	Private _DsBak As Integer
	Private _EsBrrDsBak As Boolean = False
	Private _LstDbAdc As String
	''' <summary>
	''' True only when the process was started with the exact argument -B; it switches error
	''' reporting from message boxes to the event log and makes Exe_Bak end the process.
	''' </summary>
	Private _EsBatch As Boolean = False
	Private _EsIclDbAdc As Boolean = False
	''' <summary>
	''' Set as a side effect of every SQLVer_Obt call; Scr_Mdo reads it to decide whether the plain
	''' SQL format may be chosen.
	''' </summary>
	Private _VerSQL As VerSQL
	Private _EsNtfMail As Boolean = False
	Private _NomDB As String
	Private _PswDB As String
	Private _NomSrv As String
	Private _NtfA As String
	Private _EsCompBak As Boolean
	Private _NomUsrDB As String
	Private _NomArchBak As String
	''' <summary>
	''' CFG.XML sits in the folder of the running executable, not in the working directory.
	''' </summary>
	Private _NomArchCFG As String = Path.Combine(My.Application.Info.DirectoryPath, "CFG.XML")
	Private _MailSMTP As String
	Private _MailUsr As String
	Private _MailPsw As String
	
	''' <summary>
	''' Subkey under HKEY_LOCAL_MACHINE that RegKey_Obt opens for the server, database and encrypted
	''' credentials.
	''' </summary>
	Public Const wpyReg_SectionKey As String = "Software\Evrelix\Lattice Pro\"

#End Region
	
	Public Sub New()

		' Esta llamada es exigida por el diseñador.
		InitializeComponent()

		' Agregue cualquier inicialización después de la llamada a InitializeComponent().
	End Sub

	''' <summary>
	''' Writes one entry to a Windows event log. The source is registered first if it does not
	''' exist, which needs administrative rights. Any exception is swallowed and reported only as a
	''' False result, so callers that ignore the result never fail because of logging.
	''' </summary>
	Public Shared Function WriteToEventLog(Entry As String, Optional AppName As String = "Lattice - SQLBakLite", _
	                                       Optional EventType As System.Diagnostics.EventLogEntryType = EventLogEntryType.Information, _
	                                       Optional LogName As String = "Application") As Boolean

		Dim objEventLog As New EventLog()

		Try
			'Register the App as an Event Source
			If Not EventLog.SourceExists(AppName) Then
				EventLog.CreateEventSource(AppName, LogName)
			End If

			objEventLog.Source = AppName

			'WriteEntry is overloaded; this is one
			'of the simplest versions
			objEventLog.WriteEntry(Entry, EventType)

			Return True

		Catch Ex As Exception
			Return False
		Finally
			objEventLog.Dispose
		End Try
	End Function
	
	#Region "Métodos"
	
	''' <summary>
	''' Deletes one file and logs before and after. Any exception is rethrown, so callers such as
	''' Arch_BrrAnt and Exe_BrrBak decide whether a failed delete is fatal.
	''' </summary>
	Private Sub Arch_Brr(NomArch As String)
		
		Try
			_Logger.Info(String.Format("Borrando archivo {0}", NomArch))

			My.Computer.FileSystem.DeleteFile(NomArch)

			_Logger.Info(String.Format("Archivo {0} Borrado", NomArch))
			
		Catch ex As IOException
			' An IOException (e.g. file in use) is logged and rethrown after a 5 second pause, so
			' the caller knows the file is still there.
			Threading.Thread.Sleep(5000)
			_Logger.Error(ex)
			Throw
		
		Catch ex As Exception
			_Logger.Error(ex)
			Throw ex
		End Try
	End Sub
	
	''' <summary>
	''' Deletes every top-level file in Pth whose creation time is earlier than now minus Ds days.
	''' For example, with Ds = 7, only files created more than seven days ago are deleted. A failed
	''' delete is logged and recorded, and the loop goes on, so Ierr holds only the last message. A
	''' failure to list the folder stops the purge.
	''' </summary>
	Private Sub Arch_BrrAnt(Pth As String,Ds As Integer, ByRef Ierr As String)
			
		Try
			For Each Arch As String In My.Computer.FileSystem.GetFiles(Pth, FileIO.SearchOption.SearchTopLevelOnly, "*.*")
				
				If My.Computer.FileSystem.GetFileInfo(Arch).CreationTime < Now.AddDays(Ds * -1) Then
					Try
						Arch_Brr(Arch)
					Catch ex As Exception
						_Logger.Error(ex)
						Ierr = ex.Message
						
						WriteToEventLog(ex.Message)
					End Try
				End If
				
			Next
			
		Catch ex As Exception
			_Logger.Error(ex)
			Ierr = ex.Message
		End Try
		
	End Sub
	
	''' <summary>
	''' Keeps the backup name template in both the field and _Cfg, then refreshes which controls are
	''' enabled.
	''' </summary>
	Private Sub AsNomArchBak_TxtChg(sender As Object, e As System.EventArgs) Handles asNomArchBak.TxtChg
		_Cfg.NomArchBak = asNomArchBak.SelArch : _NomArchBak = _Cfg.NomArchBak
		Scr_Mdo
	End Sub
	
	''' <summary>
	''' Runs BACKUP DATABASE for NomDB into the file NomArchBak with SQL authentication. On success
	''' it sets EsBakOk; on failure it clears EsBakOk, fills IErr and reports the message, and it
	''' never throws. The connection is opened only after the version and edition probes, because
	''' those helpers query only while the connection is closed.
	''' </summary>
	Private Sub BakUpDBCmd (NomDB As String, ByRef NomArchBak As String,ByRef EsBakOk As Boolean, ByRef IErr As String)
		
		Dim EsWinAut As Boolean = False, EsSrvExpress As Boolean, EsSrvStandard As Boolean
		Dim Msg As String
		Dim SqlCmd As String
		Dim VerSQLServer As Integer
		Dim NomMet As String = MethodBase.GetCurrentMethod.Name
		
		Msg = $"Iniciando respaldo de {NomDB}"
		
		WriteToEventLog(Msg)
		
		St_Set(Msg)
		
		Try
			
			Cursor = Cursors.WaitCursor
			
			Using Cnx As New SqlConnection(CnxStr_Obt(EsWinAut, _NomSrv, NomDB, _NomUsrDB, _PswDB))
				
				VerSQLServer = SQLVer_Obt(Cnx)
				EsSrvExpress = EsExpress(Cnx)
				EsSrvStandard = EsStandard(Cnx)
				
				' The database name goes into a bracketed identifier, so ] is doubled; the path
				' and backup name go into N'...' literals, so ' is doubled. For example, database
				' Ven]tas becomes [Ven]]tas]. INIT overwrites existing backup sets in the file,
				' and STATS = 10 reports progress every 10 percent.
				SqlCmd =  _
					String.Format("BACKUP DATABASE [{0}]" & vbTab & "TO  DISK = N'{1}' WITH   NOFORMAT, " &  _
					IIf(VerSQLServer >= VerSQL.SQL2008 And False And (Not EsSrvExpress Or Not EsSrvStandard), "  COMPRESSION,  ", "") &  _
					"  INIT,   " &  _
					"  NAME = N'{2}-Full Database Backup', " &  _
					"  SKIP,  " &  _
					"  STATS = 10; ", _
					Replace(NomDB, "]", "]]"), Replace(NomArchBak, "'", "''"), Replace(NomDB, "'", "''"))
				
				Dim Cmd As New SqlCommand(SqlCmd, Cnx)
				
				' 0 removes the command timeout, so a long backup is not cancelled client-side.
				Cmd.CommandTimeout = 0
				
				Cnx.Open
				
				Cmd.ExecuteNonQuery
				
				EsBakOk = True
				
			End Using
			
		Catch ex As Exception
			
			EsBakOk = False
			
			_Logger.Error(ex)
			
			IErr = ex.Message
			
			If _EsBatch Then
				WriteToEventLog(IErr , , EventLogEntryType.Error)
			Else
				MsgBox($"{IErr}{vbNewLine}{vbNewLine}{NomMet}", MsgBoxStyle.Critical)
			End If
			
		Finally
			Cursor = Cursors.Default
			St_Set
		End Try
	End Sub
	
	Private Sub ChkAnxFchNom_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkAnxFchNom.CheckedChanged
		_EsAnxFchNom = chkAnxFchNom.Checked : _Cfg.EsAnxFchNom = _EsAnxFchNom
		Scr_Mdo
	End Sub

	Private Sub ChkBrrBak_CheckedChanged(sender As Object, e As System.EventArgs) Handles chkBrrBak.CheckedChanged
		_EsBrrBak = chkBrrBak.Checked : _Cfg.EsBrrBak = _EsBrrBak
		Scr_Mdo
	End Sub
	
	Private Sub ChkBrrDsBak_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkBrrDsBak.CheckedChanged
		_EsBrrDsBak = chkBrrDsBak.Checked : _Cfg.EsBrrDsBak = _EsBrrDsBak
		Scr_Mdo
	End Sub
	
	Private Sub ChkCopA_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkCopA.CheckedChanged
		_EsCopA = chkCopA.Checked : _Cfg.EsCopA = _EsCopA
		Scr_Mdo
	End Sub

	Private Sub chkEsIclDbAdc_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkEsIclDbAdc.CheckedChanged
		_EsIclDbAdc = chkEsIclDbAdc.Checked : _Cfg.EsIclDbAdc = _EsIclDbAdc
		Scr_Mdo
	End Sub
	
	Private Sub ChkEsCompBak_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkEsCompBak.CheckedChanged
		_EsCompBak = chkEsCompBak.Checked :   _Cfg.EsComp = _EsCompBak
		Scr_Mdo
	End Sub
	
	''' <summary>
	''' Lets the user edit the WinRAR path and switches, pre-filled with defaults, and saves them to
	''' CFG.XML right away when the dialog returns OK.
	''' </summary>
	Private Sub CmdRARPpds_Click(sender As System.Object, e As System.EventArgs) Handles cmdRARPpds.Click
		
		Dim Dlg As DlgCfgRAR = New DlgCfgRAR(_Cfg)
		
		Dim RutWinRAR As String = Path.Combine(My.Computer.FileSystem.SpecialDirectories.ProgramFiles, "WinRAR\WinRAR.exe")
		
		' When a 32-bit process runs on a 64-bit OS, ProgramFiles points to the (x86) folder. For
		' example, C:\Program Files (x86)\WinRAR\WinRAR.exe becomes C:\Program
		' Files\WinRAR\WinRAR.exe.
		If RutWinRAR.Contains("x86") And Environment.Is64BitOperatingSystem Then
			
			RutWinRAR = RutWinRAR.Replace(" (x86)", "").Trim
			
		End If
		
		' RAR command a (add to archive) with -ep, which stores the file without its folder path;
		' RarBak appends the archive and source names to this.
		Dim PmtWinRAR As String = "a -ep"
		
		Dlg.RutWinRAR = RutWinRAR
		Dlg.PmtWinRAR = PmtWinRAR
		
		Dlg.ShowDialog
		
		If Dlg.DialogResult = DialogResult.OK Then
			
			' A dialog value of Nothing becomes an empty string, so the Trim calls below cannot
			' fail.
			RutWinRAR = IIf(Dlg.RutWinRAR Is Nothing,"",Dlg.RutWinRAR)
			PmtWinRAR = IIf(Dlg.PmtWinRAR Is Nothing,"",Dlg.PmtWinRAR)
			
			_Cfg.RutWinRAR = RutWinRAR.Trim : _Cfg.PmtWinRAR = PmtWinRAR.Trim
			
			_Cfg.Sz(_NomArchCFG)
		End If
		
	End Sub
	
	''' <summary>
	''' Connects with SQL authentication only to read the server version into _VerSQL. Exceptions
	''' are not caught here: Load catches them, while ToolCnxTst_Click shows "Conexión OK" only when
	''' none occurs.
	''' </summary>
	Private Sub Cnx_Tst(NomSrv As String, NomDB As String)
		
		Using Cnx As New SqlConnection(CnxStr_Obt(EsWinAut:=False, NomSrv:=NomSrv, NomDB:=NomDB, Usr:=_NomUsrDB, Psw:=_PswDB))
			
			_VerSQL = SQLVer_Obt(Cnx)
			
		End Using
		
	End Sub
	
	''' <summary>
	''' Builds a SqlClient connection string with either SQL login credentials or Integrated
	''' Security. The values are inserted as they are, with no quoting.
	''' </summary>
	Private Function CnxStr_Obt(EsWinAut As Boolean, NomSrv As String, NomDB As String, Optional Usr As String = "SA", Optional Psw As String = "") As String
		
		If Not EsWinAut Then
			CnxStr_Obt = String.Format("Data Source={0};Initial Catalog={1};User Id={2};Password={3};", _
			                           NomSrv, NomDB, Usr, Psw)
		Else
			CnxStr_Obt = String.Format("Data Source={0};Initial Catalog={1};Integrated Security=SSPI;", _
			                           NomSrv, NomDB)
		End If
	End Function
	
	''' <summary>
	''' Copies every file in PthOri that matches WildCard into PthDst, overwriting files of the same
	''' name. The first failure stops the loop and leaves its message in Ierr, so files after it are
	''' not copied.
	''' </summary>
	Private Sub CopAll(ByVal PthOri As String, ByVal PthDst As String, WildCard As String, ByRef Ierr As String)
		
		Try
			Dim Arr As String() = Directory.GetFiles(PthOri , WildCard)
			
			For Each Arch As String In Arr
				Dim Nom As String = My.Computer.FileSystem.GetName(Arch)
				Dim NomDst As String = Path.Combine(PthDst, Nom)
				SyncLock Me
					File.Copy(Arch, NomDst, True)
					St_Set("Copiando {0} a {1}...", Arch, NomDst)
				End SyncLock
			Next
			
		Catch ex As Exception
			_Logger.Error(ex)
			Ierr = ex.Message
		End Try
		
	End Sub
	
	''' <summary>
	''' Copies one archive or .bak into PthDst. The target name is the source's base name plus its
	''' last extension; when _EsAnxFchNom is set, a timestamp is added. Errors are reported and left
	''' in Ierr, and the method never throws.
	''' </summary>
	Private Sub CopBakA (NomArchOri As String, PthDst As String, ByRef Ierr As String)
		
		Dim Pf As String
		Dim NomArchDst As String
		Dim NomSinExt As String = ""
		Dim PtoPos As Integer
		Dim NomMet As String = MethodBase.GetCurrentMethod.Name
		
		WriteToEventLog($"Copiando {NomArchOri}")
		
		Try
			
			Cursor = Cursors.WaitCursor
			
			St_Set("Copiando {0} a {1}...", NomArchOri, PthDst)
			
			Ierr = ""
			
			PtoPos = NomArchOri.LastIndexOf(".")
			
			If PtoPos > -1 Then
				Pf = NomArchOri.Substring(PtoPos)
			Else
				Pf = ""
			End If
			
			' Without a date, up to two extensions are stripped before the last one is put back.
			' For example, C:\Resp\Ventas.zip gives Pf = .zip and NomSinExt = Ventas, so the copy
			' is PthDst\Ventas.zip.
			If Not _EsAnxFchNom Then
				
				If PtoPos <> -1 Then
					NomSinExt = NomArchOri.Substring(0,NomArchOri.LastIndexOf("."))
				Else
					NomSinExt = NomArchOri
				End If
				
				PtoPos = NomSinExt.LastIndexOf(".")
				
				If PtoPos <> -1 Then NomSinExt = NomSinExt.Substring(0, NomSinExt.LastIndexOf("."))
				
				NomSinExt = My.Computer.FileSystem.GetName(NomSinExt)
				
			Else
				PtoPos = NomArchOri.LastIndexOf(".")
				If PtoPos > 0 Then NomSinExt = NomArchOri.Substring(0, PtoPos)
				NomSinExt = My.Computer.FileSystem.GetName(NomSinExt)
				
				' With a date "Ventas.zip" becomes "Ventas.<yyyyMMdd-HHmm>.zip".
				NomSinExt = String.Format("{0}.{1:yyyyMMdd-HHmm}", NomSinExt, Now)
			End If
			
			NomArchDst = Path.Combine(PthDst, $"{NomSinExt}{Pf}")
			
			SyncLock Me
				
				File.Copy(NomArchOri, NomArchDst, True)
				
				My.Application.DoEvents()
				
			End SyncLock
			
		Catch ex As Exception
			
			_Logger.Error(ex)
			
			Ierr = ex.Message
			
			If _EsBatch Then
				WriteToEventLog(ex.Message , , EventLogEntryType.Error)
			Else
				MsgBox($"{Ierr}{vbNewLine}{vbNewLine}{NomMet}" , MsgBoxStyle.Critical)
			End If
			
		Finally
			Cursor = Cursors.Default
			
			St_Set
		End Try
	End Sub
	
	''' <summary>
	''' Copies every volume of a multi-volume RAR set. The wildcard is the first part of the archive
	''' name, then *, then the extension. For example, Ventas.rar gives Ventas*.rar, which matches
	''' Ventas.part1.rar and Ventas.part2.rar. Volumes are looked for in the folder of the
	''' configured _NomArchBak template.
	''' </summary>
	Private Sub CopBakMultA(NomArchCompd As String, ByRef Ierr As String)
		
		Dim Pf As String = ""
		
		Try
			Dim PthOri As String
			Dim PtoPos As Integer
			Dim NomArch As String
			
			
			NomArch = My.Computer.FileSystem.GetName(NomArchCompd)
			
			PtoPos = NomArch.LastIndexOf(".")
			
			If PtoPos > 0 Then Pf = NomArch.Substring(PtoPos)
			
			PthOri = My.Computer.FileSystem.GetParentPath(_NomArchBak)
			
			Dim WildCard As String = NomArch.Substring(0 , NomArch.IndexOf(Pf)) & "*" & Pf
			
			CopAll(PthOri , _FldrCopA, WildCard, Ierr:=Ierr)
			
		Catch ex As Exception
			
			_Logger.Error(ex)
			
			Ierr = ex.Message
			
		End Try
		
	End Sub
	
	''' <summary>
	''' Returns True when SERVERPROPERTY('edition') contains "Express", for example "Express Edition
	''' (64-bit)". The connection must be closed: it is opened and closed here. On an already open
	''' connection no query runs and the result is False.
	''' </summary>
	Private Function EsExpress(byval Cnx As SqlConnection) As Boolean
		
		If Not Cnx.State = ConnectionState.Open Then
			Cnx.Open
			
			Dim Res As Object = New SqlCommand ("select serverproperty('edition')", Cnx).ExecuteScalar
			Dim VerSrv As String = IIf(IsDBNull(Res), "", Res.ToString)
			
			Cnx.Close
			
			If VerSrv.Contains("Express") Then
				EsExpress = True
			Else
				EsExpress = False
			End If
		End If
		
	End Function
	
	''' <summary>
	''' Same check as EsExpress but for "Standard", with the same closed-connection requirement.
	''' </summary>
	Private Function EsStandard(byval Cnx As SqlConnection) As Boolean
		
		If Not Cnx.State = ConnectionState.Open Then
			Cnx.Open
			
			Dim Res As Object = New SqlCommand ("select serverproperty('edition')", Cnx).ExecuteScalar
			Dim VerSrv As String = IIf(IsDbNull(Res) , "" , Res.ToString)
			
			Cnx.Close
			
			If VerSrv.Contains("Standard") Then
				EsStandard = True
			Else
				EsStandard = False
			End If
		End If
		
	End Function
	
	''' <summary>
	''' Runs the pipeline for the main database in this order: backup, compress, delete the .bak,
	''' copy, purge old copies. A failed backup skips compression, deletion and copying. The
	''' deletion runs only when a separate archive was made, so the SQL format never loses its only
	''' file.
	''' </summary>
	Private Sub Exe_Bak
		
		Dim EsBakOk As Boolean, EsBrrOk As Boolean, EsCompBak As Boolean, EsCopAOk As Boolean, EsVolComp As Boolean
		Dim IErr As String = ""
		Dim IErrCopA As String = ""
		Dim NomArchBak As String = ""
		Dim NomArchCompd As String = ""
		Dim IErrDsBrr As String = ""
		
		Dim TsTmpFin As TimeSpan = Nothing
		Dim TsTmpIni As TimeSpan = Nothing
		
		Dim DcsStBak As New Dictionary(Of String,StBak)
		
		Try
			TsTmpIni = New TimeSpan(Now.Ticks)
			
			' The template's {0} is replaced by the database name. For example, D:\Resp\{0}.bak
			' with Ventas gives D:\Resp\Ventas.bak.
			NomArchBak = String.Format(asNomArchBak.SelArch, _NomDB)
			
			BakUpDBCmd(_NomDB, NomArchBak, EsBakOk, IErr)
			
			If String.IsNullOrEmpty(IErr) And EsBakOk Then
				Exe_CompDB(NomArchBak, NomArchCompd, EsCompBak, EsVolComp)
			End If           
			
			If _EsBrrBak And EsBakOk And EsCompBak And _FmtComp <> FmtComp.SQL Then
				Exe_BrrBak(NomArchBak, EsBrrOk)
			End If
			
			If (_EsCopA And EsBakOk) Then
				If EsVolComp = False Then
					CopBakA(NomArchCompd , _FldrCopA, IErrCopA)
				Else
					CopBakMultA(NomArchCompd, IErrCopA)
				End If
				
				EsCopAOk = IErrCopA = ""
			End If
			
			If EsBakOk And _EsBrrDsBak Then
				Arch_BrrAnt(_FldrCopA, _DsBak, IErrDsBrr)
			End If
			
		Catch ex As Exception
			
			_Logger.Error(ex)
			
			Dim Msg As String = ""
			
			' The message prefix names the first step that did not succeed, judged from the flags
			' reached before the exception.
			If Not EsBakOk Then Msg = "Error realizando respaldo." & vbNewLine
			If EsBakOk And Not EsCompBak Then Msg = "Error comprimiendo respaldo." & vbNewLine
			If _EsBrrBak And EsBakOk And EsCompBak And Not EsBrrOk Then Msg = "Error borrando respaldo." & vbNewLine
			Msg &= ex.Message
			
			If _EsBatch Then
				WriteToEventLog(Msg , , EventLogEntryType.Error)
			Else
				MsgBox(Msg, MsgBoxStyle.Critical, "Error")
			End If
			
		Finally
			
			' Elapsed time is now minus the start, both taken as tick counts. Hours, Minutes and
			' Seconds are components, so 3725 seconds shows as 01:02:05, and days are not shown.
			TsTmpFin = New TimeSpan(Now.Ticks) : TsTmpFin = TsTmpFin.Subtract(TsTmpIni)
			
			St_Set("Listo respaldo de '{3}' en {0:00}:{1:00}:{2:00}", TsTmpFin.Hours, TsTmpFin.Minutes, TsTmpFin.Seconds, NomArchBak)
			
		End Try
		
		' Only the main database is reported, after an error too; Exe_BakDbAdc sends no notification.
		DcsStBak.Add(_NomDB, New StBak(Now, EsBakOk, EsCompBak, EsCopAOk, IErr, IErrCopA))

		If _EsNtfMail Then 
			SendNtfEmail(DcsStBak)
		End If
		
		' End stops the process at once, after an error too: FormClosed never fires and Cfg_Grd
		' never saves settings in batch mode.
		If _EsBatch Then
			End
		End If
	End Sub
	
	''' <summary>
	''' Backs up model, master, msdb and every name in the comma-separated list, one after another,
	''' with the same steps as Exe_Bak but copying before deleting the .bak. Names are only trimmed,
	''' so a repeated name is backed up twice. No notification is sent here.
	''' </summary>
	Private Sub Exe_BakDbAdc
		
		Dim EsBakOk As Boolean, EsBrrOk As Boolean, EsCompBak As Boolean, EsCopAOk As Boolean, EsVolComp As Boolean
		Dim IErr As String = ""
		Dim IErrCopA As String = ""
		Dim NomArchBak As String = ""
		Dim NomArchCompd As String = ""
		Dim IErrDsBrr As String = ""
		Dim TsTmpFin, TsTmpIni As TimeSpan
		
		Dim DBLst As New List(Of String)() From {"model", "master", "msdb"}
		
		If Not String.IsNullOrEmpty(txtLstDbAdc.Text) Then
			Dim LstDbAdc As String() = txtLstDbAdc.Text.Split(",")
			For Each NomDB As String In LstDbAdc
				DBLst.Add(NomDB.Trim)
			Next
		End If
		
		Try
			TsTmpIni = New TimeSpan(Now.Ticks)
			
			For Each NomDB As String In DBLst
				
				' The folder comes from the main template and the file name from the current
				' database. For example, D:\Resp\{0}.bak gives D:\Resp\msdb.bak for msdb.
				NomArchBak = String.Format(asNomArchBak.SelArch, _NomDB)
				NomArchBak = Path.Combine(Path.GetDirectoryName(NomArchBak), $"{NomDB}.bak")
				

				' The error texts and the delete flag are reset for each database so that one
				' database's failure is not reported against the next.
				IErr = "" : IErrCopA = ""
				EsBrrOk = False
				
				BakUpDBCmd (NomDB, NomArchBak, EsBakOk, IErr)
				
				If String.IsNullOrEmpty(IErr) And EsBakOk Then 
					Exe_CompDB(NomArchBak, NomArchCompd, EsCompBak, EsVolComp)
				End If
				
				If _EsCopA And EsBakOk Then
					If EsVolComp = False Then
						CopBakA(NomArchCompd, _FldrCopA, IErrCopA)
					Else
						CopBakMultA(NomArchCompd, IErrCopA)
					End If
					
					EsCopAOk = IErrCopA = ""
				End If
				
				If _EsBrrBak And EsBakOk And EsCompBak And _FmtComp <> FmtComp.SQL Then
					Exe_BrrBak(NomArchBak, EsBrrOk)
				End If
				
				If EsBakOk And _EsBrrDsBak Then
					Arch_BrrAnt(_FldrCopA, _DsBak, IErrDsBrr)
				End If
				
			Next
			
		Catch ex As Exception
			
			_Logger.Error(ex)
			
			Dim Msg As String = ""
			
			If Not EsBakOk Then Msg = "Error realizando respaldo." & vbNewLine
			If EsBakOk And Not EsCompBak Then Msg = "Error comprimiendo respaldo." & vbNewLine
			If _EsBrrBak And EsBakOk And EsCompBak And Not EsBrrOk Then Msg = "Error borrando respaldo." & vbNewLine
			Msg &= ex.Message
			
			If _EsBatch Then
				WriteToEventLog(Msg , , EventLogEntryType.Error)
			Else
				MsgBox(Msg, MsgBoxStyle.Critical, "Error")
			End If
			
		Finally
			
			TsTmpFin = New TimeSpan(Now.Ticks) : TsTmpFin = TsTmpFin.Subtract(TsTmpIni)
			St_Set("Listo respaldo de '{3}' en {0:00}:{1:00}:{2:00}", TsTmpFin.Hours, TsTmpFin.Minutes, TsTmpFin.Seconds, NomArchBak)
			
		End Try
	End Sub
	
	''' <summary>
	''' Deletes the .bak after compression. EsOkBrrBak ends False when the file is missing or
	''' Arch_Brr throws; in both cases the exception is absorbed and nothing is reported.
	''' </summary>
	Private Sub Exe_BrrBak(ByVal NomArchBak As String, ByRef EsOkBrrBak As Boolean)
		
		Dim Msg As String = ""
		Dim NomMet As String = MethodBase.GetCurrentMethod.Name
		
		Msg = $"Borrandoarchivo{NomArchBak}"
		
		WriteToEventLog(Msg)
		
		St_Set(Msg)
		
		EsOkBrrBak = True
		
		Try
			
			If File.Exists(NomArchBak) Then
				
				Try
					Arch_Brr(NomArchBak)
				Catch ex As Exception
					EsOkBrrBak = False
				End Try
				
			Else
				EsOkBrrBak = False
			End If
			
		Catch ex As Exception
			_Logger.Error(ex)
			
			Dim IErr As String = ex.Message
			
			If _EsBatch Then
				WriteToEventLog(ex.Message , , EventLogEntryType.Error)
			Else
				MsgBox($"{IErr}{vbNewLine}{vbNewLine}{NomMet}"  , MsgBoxStyle.Critical)
			End If
			
		End Try
		
		St_Set
		
	End Sub
	
	''' <summary>
	''' Turns the .bak into the file that later steps copy, according to _FmtComp, and returns its
	''' name in NomArchCompd. For SQL the .bak itself is the result and counts as compressed. EsVol
	''' is set only for RAR, True when the switches contain -v (multi-volume), and it routes copying
	''' to CopBakMultA.
	''' </summary>
	Private Sub Exe_CompDB(ByVal NomArchBak As String, ByRef NomArchCompd As String, ByRef EsOkComp As Boolean, ByRef EsVol As Boolean)
		
		Dim Ierr As Exception = Nothing
		Dim RutWinRAR As String = _Cfg.RutWinRAR
		Dim PmtWinRAR As String = _Cfg.PmtWinRAR
		Dim Msg As String
		
		EsOkComp = False
		
		Msg = $"Comprimiendo respaldo {NomArchBak}"
		
		WriteToEventLog(Msg)
		
		St_Set(Msg)
		
		Select Case _FmtComp
				
			Case FmtComp.SQL
				NomArchCompd = NomArchBak
				EsOkComp = True
				
			Case FmtComp.RAR
				' RarBak throws FileNotFoundException when WinRAR is missing, before its own Try,
				' so that error reaches the caller's Catch.
				RarBak(NomArchBak, NomArchCompd, EsOkComp, RutWinRAR, PmtWinRAR)
				EsVol = PmtWinRAR.Contains("-v")
				
			Case FmtComp.Zip
				ZipBak(NomArchBak, NomArchCompd, Ierr)
				
				If Ierr Is Nothing Then EsOkComp = True
		End Select
		
		St_Set
		
	End Sub
	
	''' <summary>
	''' Extra databases are backed up first, because in batch mode Exe_Bak ends the process.
	''' </summary>
	Private Sub ExeBak_Click(sender As System.Object, e As System.EventArgs) Handles toolBak.Click, mnuExeBak.Click
		If _EsIclDbAdc Then
			Exe_BakDbAdc
		End If
		
		Exe_Bak
	End Sub
	
	''' <summary>
	''' Loads the server and database names and the encrypted user and password from the registry.
	''' An empty user or password leaves the matching field as it was. A missing subkey throws, and
	''' Load catches that.
	''' </summary>
	Private Sub Pmt_Crg()
		
		Dim NomUsrDBEnc, PswDBEnc As String
		
		Dim EncObj As New GE_Encryt.clsEncrypt
		
		_NomDB = RegKey_Obt("NomBd")
		_NomSrv = RegKey_Obt("NomSrvBd")
		NomUsrDBEnc = RegKey_Obt("UsrBd")
		
		If Trim(NomUsrDBEnc) <> "" Then
			
			_NomUsrDB = EncObj.Decrypt_Txt(NomUsrDBEnc)
			
		End If
		
		PswDBEnc = RegKey_Obt("PswBd")
		If Trim(PswDBEnc) <> "" Then
			
			_PswDB = EncObj.Decrypt_Txt(PswDBEnc)
			
		End If
	End Sub
	
	''' <summary>
	''' Clears the backup template box; Cfg_Mos, which runs after this in Load, fills it from the
	''' configuration.
	''' </summary>
	Private Sub Pmt_Mos()
		
		txtnomSrv.Text = _NomSrv
		txtNomDB.Text = _NomDB
		asNomArchBak.Text = ""
		
	End Sub
	
	Private Sub PsFldrCopA_FldrChg() Handles psFldrCopA.FldrChg
		_FldrCopA = psFldrCopA.SelPth : _Cfg.FldrCopA = psFldrCopA.SelPth
		Scr_Mdo
	End Sub

	''' <summary>
	''' Compresses the .bak with WinRAR into a .rar of the same base name in the same folder. For
	''' example, D:\Resp\Ventas.bak with "a -ep" runs: a -ep "D:\Resp\Ventas.rar"
	''' "D:\Resp\Ventas.bak". Failures after the executable check are logged and clear EsOk instead
	''' of throwing.
	''' </summary>
	Private Sub RarBak (NomArchBak As String, ByRef NomArchRARd As String, ByRef EsOk As Boolean , RutWinRAR As String , Optional PmtWinRAR As String = "a -ep")

		Dim NomArchRAR As String, Pth As String, NomSinExt As String, Comando As String
		Dim PtoPos As Long
		Dim NomMet As String = MethodBase.GetCurrentMethod.Name
		
		St_Set("Buscando WinRAR...")
		If Not File.Exists(RutWinRAR) Then
			Throw New FileNotFoundException
		End If
		
		St_Set("Comprimiendo con WinRAR...")

		Try

			Pth = My.Computer.FileSystem.GetParentPath(NomArchBak)

			NomSinExt = My.Computer.FileSystem.GetName(NomArchBak)
			
			PtoPos = NomSinExt.LastIndexOf(".")
			
			If PtoPos > 0 Then NomSinExt = NomSinExt.Substring(0,PtoPos)
			
			NomArchRAR =  My.Computer.FileSystem.CombinePath(Pth, $"{NomSinExt}.rar")
			
			Comando = $"{PmtWinRAR} ""{NomArchRAR}"" ""{NomArchBak}"""
			
			' Blocks until the archiver exits so the .rar exists before the delete and copy steps;
			' an exit code other than 0 is an error, as when WinRAR cannot run.
			Dim PrcRAR As Process = Process.Start(New ProcessStartInfo(RutWinRAR, Comando) With{.UseShellExecute = True, .WorkingDirectory = Pth})
			PrcRAR.WaitForExit
			If PrcRAR.ExitCode <> 0 Then Throw New Exception($"WinRAR terminó con el código {PrcRAR.ExitCode}")

			NomArchRARd = NomArchRAR
			EsOk = True

		Catch ex As Exception
			_Logger.Error(ex)

			EsOk = False
			WriteToEventLog($"{ex.Message}{vbNewLine}{vbNewLine}{NomMet}" , , EventLogEntryType.Error)
		End Try

		St_Set

	End Sub
	
	Private Sub RbtFmtRAR_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles rbtFmtRAR.CheckedChanged
		_FmtComp = FmtComp.RAR : _Cfg.FmtComp = FmtComp.RAR
		Scr_Mdo
	End Sub
	
	Private Sub RbtFmtSQL_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles rbtFmtSQL.CheckedChanged
		_FmtComp = FmtComp.SQL : _Cfg.FmtComp = FmtComp.SQL
		Scr_Mdo
	End Sub
	
	Private Sub RbtFmtZip_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles rbtFmtZip.CheckedChanged
		_FmtComp = FmtComp.Zip : _Cfg.FmtComp = FmtComp.Zip
		Scr_Mdo
	End Sub

	''' <summary>
	''' Reads one value from the HKLM section key and trims it. A missing value gives VlrOms, an
	''' empty string by default. A missing subkey makes OpenSubKey return Nothing, and the call then
	''' throws.
	''' </summary>
	Private Function RegKey_Obt (ValueKey As String, Optional ByRef VlrOms As Object = "") As String

		Return Microsoft.Win32.Registry.LocalMachine.OpenSubKey(wpyReg_SectionKey).GetValue(ValueKey, VlrOms).ToString.Trim
		
	End Function
	
	''' <summary>
	''' Derives the enabled state of controls from the current settings. Every settings handler
	''' calls it after changing a value.
	''' </summary>
	Private Sub Scr_Mdo
		
		toolBak.Enabled = True
		txtNomDB.Enabled = False
		txtnomSrv.Enabled = False
		
		rbtFmtRAR.Enabled = _EsCompBak
		rbtFmtZip.Enabled = _EsCompBak
		' The plain SQL format can be picked only when compression is on and the connected server
		' was detected as 2008 or 2012.
		rbtFmtSQL.Enabled = _EsCompBak And (_VerSQL = VerSQL.SQL2008 Or _VerSQL = VerSQL.SQL2012)
		
		psFldrCopA.Enabled = _EsCopA : chkAnxFchNom.Enabled = _EsCopA
		
		txtNftA.Enabled = _EsNtfMail : cmdTstNtf.Enabled = _EsNtfMail And _
		txtNftA.TextLength > 0
		
	End Sub
	
	Private Sub SQLBakLite_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
		Cfg_Grd
	End Sub
	
	''' <summary>
	''' Startup order matters. Registry parameters and CFG.XML must be loaded before Cfg_Mos copies
	''' them into controls, and the connection test must set _VerSQL before Scr_Mdo uses it. In
	''' batch mode the backups run at the end of Load.
	''' </summary>
	Private Sub SQLBakLite_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
		
		Dim SysArs As String() = Environment.GetCommandLineArgs
		
		If SysArs.Length > 1 Then
			If SysArs.Contains("-B") Then
				_EsBatch = True
			End If
		End If

		Try
			Pmt_Crg
		Catch ex As Exception
			_Logger.Error(ex)
			
			If Not _EsBatch Then MsgBox("No se pudo cargar la información de los parámetros de la base de datos del Registry", MsgBoxStyle.Critical)
		End Try
		
		Cfg_Crg
		
		Pmt_Mos
		
		Cfg_Mos
		
		Try
			' The test runs when either the server or the database name is present.
			If Not String.IsNullOrEmpty(_NomSrv) Or Not String.IsNullOrEmpty(_NomDB) Then
				Cnx_Tst(_NomSrv, _NomDB)
			End If
		Catch ex As Exception
			_Logger.Error(ex)
			
			If Not _EsBatch Then MsgBox($"Error probando la conexión con {_NomSrv}." , MsgBoxStyle.Critical)
		End Try
		
		Scr_Mdo
		
		If _EsBatch Then
			
			If _EsIclDbAdc Then
				Exe_BakDbAdc
			End If
			
			Exe_Bak
		End If
	End Sub
	
	''' <summary>
	''' Reads the major version from ServerVersion, for example 10 from "10.50.1600", and maps 8 to
	''' 11 onto VerSQL. The result is also stored in _VerSQL. The connection must be closed: if it
	''' is already open, NumVer stays 0 and the result is NA.
	''' </summary>
	Private Function SQLVer_Obt (ByVal Cnx As SqlConnection) As Integer
		
		Dim NumVer As Integer
		
		If Not Cnx.State = ConnectionState.Open Then
			Cnx.Open
			NumVer = Cnx.ServerVersion.Split(".")(0)
			
			Cnx.Close
		End If
		
		Select Case NumVer
				Case 8
					_VerSQL = VerSQL.SQL2000
					Return VerSQL.SQL2000
				Case 9
					_VerSQL = VerSQL.SQL2005
					Return VerSQL.SQL2005
				Case 10
					_VerSQL = VerSQL.SQL2008
					Return VerSQL.SQL2008
				Case 11
					_VerSQL = VerSQL.SQL2012
					Return VerSQL.SQL2012
				Case else
					_VerSQL = VerSQL.NA
					Return VerSQL.NA
			End Select
	End Function
	
	''' <summary>
	''' Shows a status text; DoEvents lets the label repaint while the long synchronous work runs on
	''' the UI thread.
	''' </summary>
	Private Sub St_Set(Optional Msg As String = "")
		
		lblStMsg.Text = Msg : lblStMsg.ToolTipText = Msg
		
		My.Application.DoEvents()
	End Sub
	
	''' <summary>
	''' Same as the other overload, but the text is a composite format filled from PmtArr, for
	''' example St_Set("Copiando {0} a {1}...", a, b).
	''' </summary>
	Private Sub St_Set(Msg As String, ParamArray PmtArr() As Object)
		lblStMsg.Text = String.Format(Msg,PmtArr) : lblStMsg.ToolTipText = String.Format(Msg,PmtArr)
		My.Application.DoEvents()
	End Sub
    
	Private Sub ToolTskAgr_Click(sender As System.Object, e As System.EventArgs) Handles toolTskAgr.Click
		
		Dim Dlg As DlgTskAgr = New DlgTskAgr

		Dlg.ShowDialog
	End Sub
	
	Private Sub UdDsBak_ValueChanged(sender As System.Object, e As System.EventArgs) Handles udDsBak.ValueChanged
		_DsBak = udDsBak.Value : _Cfg.DsBak = _DsBak
		Scr_Mdo
	End Sub

	''' <summary>
	''' Writes the .bak into a Deflate Zip next to it, named after the .bak's base name. For
	''' example, D:\Resp\Ventas.bak becomes D:\Resp\Ventas.zip, holding one entry Ventas.bak stamped
	''' with the current time. File.Create overwrites an existing Zip. On failure Ierr receives the
	''' exception, which Exe_CompDB checks.
	''' </summary>
	Private Sub ZipBak (NomArchBak As String, ByRef NomArchZipd As String, ByRef Ierr As Exception)
		
		Dim NomArch As String, NomArchZip As String, Pth As String
		Dim PosPto As Integer
		Dim NomMet As String = MethodBase.GetCurrentMethod.Name
		
		Ierr = Nothing
	
		Try
			
			Pth = My.Computer.FileSystem.GetParentPath(NomArchBak)
			
			NomArch = My.Computer.FileSystem.GetName(NomArchBak)
			
			PosPto = NomArch.LastIndexOf(".")
			
			If PosPto > -1 Then
				NomArch = NomArch.Substring(0 , PosPto)
			End If
			
			NomArchZip = Path.Combine(Pth, $"{NomArch}.zip")
			
			Using Stream As FileStream = File.Create(NomArchZip)
			
				Using Writer As IWriter = WriterFactory.Open(Stream, ArchiveType.Zip, CompressionType.Deflate)
				
					Using Fs As FileStream = New FileStream (NomArchBak, FileMode.Open)
					
					   Writer.Write (Path.GetFileName (NomArchBak), Fs, Now)

					End Using
				End Using
			End Using

            NomArchZipd = NomArchZip

		Catch ex As Exception
			_Logger.Error(ex)

			Ierr = ex
			
            If _EsBatch Then
				WriteToEventLog(ex.Message , , EventLogEntryType.Error)
			Else
				WriteToEventLog($"{ex.Message}{vbNewLine}{vbNewLine}{NomMet}" , , EventLogEntryType.Error)
				MsgBox($"{ex.Message}{vbNewLine}{vbNewLine}{NomMet}", MsgBoxStyle.Critical)
			End If
        End Try
		
    End Sub
	
	''' <summary>
	''' Replaces _Cfg with the deserialized file and copies each setting into its field; Cfg_Mos
	''' later pushes these fields into the controls.
	''' </summary>
	Private Sub Cfg_Crg
		
		_Cfg = Cfg.Dz(_NomArchCFG)
		
		_DsBak = _Cfg.DsBak
		_EsBrrDsBak = _Cfg.EsBrrDsBak
		_EsAnxFchNom = _Cfg.EsAnxFchNom
		_EsBrrBak = _Cfg.EsBrrBak
		_EsCompBak = _Cfg.EsComp
		_EsCopA = _Cfg.EsCopA
		_EsIclDbAdc = _Cfg.EsIclDbAdc
		_EsNtfMail = _Cfg.EsNtfMail
		_FmtComp = _Cfg.FmtComp
		_FldrCopA = _Cfg.FldrCopA
		_NomArchBak = _Cfg.NomArchBak
		_LstDbAdc = _Cfg.LstDbAdc
		_NtfA = _Cfg.NtfA
		
		' Valores predeterminados de SMTP y de la cuenta si la configuración no los trae.
		_MailSMTP = _Cfg.MailSMTP : If String.IsNullOrEmpty(_MailSMTP) Then _MailSMTP = "smtp.gmail.com"
		_MailUsr = _Cfg.MailUsr : If String.IsNullOrEmpty(_MailUsr) Then _MailUsr = "notificaciones@correo.example"
		_MailPsw = _Cfg.MailPsw : If String.IsNullOrEmpty(_MailPsw) Then _MailPsw = "<SMTP_PASSWORD>"
	End Sub
	
	''' <summary>
	''' Called when the form closes, so changes made through the controls are written to CFG.XML.
	''' </summary>
	Private Sub Cfg_Grd
		_Cfg.Sz(_NomArchCFG)
	End Sub
	
	Private Sub Cfg_Mos()
		
		asNomArchBak.SelArch = _NomArchBak
		txtLstDbAdc.Text = _LstDbAdc
		chkEsCompBak.Checked = _EsCompBak
		
		Select Case _FmtComp
				Case FmtComp.RAR
					rbtFmtRAR.Checked = True
				Case FmtComp.SQL
					rbtFmtSQL.Checked = True
				Case FmtComp.Zip
					rbtFmtZip.Checked = True
			End Select
			
			chkBrrBak.Checked = _EsBrrBak
			chkCopA.Checked = _EsCopA
			psFldrCopA.SelPth = _FldrCopA
			chkAnxFchNom.Checked = _EsAnxFchNom
			chkBrrDsBak.Checked = _EsBrrDsBak
			' The stored day count is raised to the control's minimum when lower, because
			' assigning a Value below Minimum would throw.
			_DsBak = IIf(_DsBak < udDsBak.Minimum, udDsBak.Minimum, _DsBak)
			udDsBak.Value = _DsBak
			chkEsIclDbAdc.Checked = _EsIclDbAdc
			chkNtfMail.Checked = _EsNtfMail
			
			txtNftA.Text = _NtfA
	End Sub

	Private Sub MnuAbt_Click(sender As System.Object, e As System.EventArgs) Handles mnuAbt.Click
		DlgAbt.ShowDialog(Me)
	End Sub
	
	Private Sub MnuSal_Click(sender As System.Object, e As System.EventArgs) Handles mnuSal.Click
		Me.Close()
	End Sub
	
	Private Sub MnuTskAgr_Click(sender As System.Object, e As System.EventArgs) Handles mnuTskAgr.Click
		Dim Dlg As DlgTskAgr = New DlgTskAgr
		
		Dlg.ShowDialog(Me)
	End Sub
	
	Private Sub ToolCfgGrd_Click(sender As System.Object, e As System.EventArgs) Handles toolCfgGrd.Click
		_Cfg.Sz(_NomArchCFG)
		
		St_Set("Configuración guardada...")
	End Sub
	
	Private Sub ToolCnxTst_Click(sender As System.Object, e As System.EventArgs) Handles toolCnxTst.Click
		Cnx_Tst(_NomSrv, _NomDB)
		
		St_Set("Conexión OK")
	End Sub

	''' <summary>
	''' Appends .bak when the template has no .bak anywhere, ignoring case. For example, D:\Resp\{0}
	''' becomes D:\Resp\{0}.bak, while D:\Resp\{0}.BAK stays as it is.
	''' </summary>
	Private Sub asNomArchBak_LostFocus(sender As Object, e As EventArgs) Handles asNomArchBak.LostFocus
		If asNomArchBak.SelArch.ToLower.LastIndexOf(".bak") = -1 And Not String.IsNullOrEmpty(asNomArchBak.SelArch) Then
			asNomArchBak.SelArch = $"{asNomArchBak.SelArch}.bak"
		End If
	End Sub

	Private Sub ChkNtfMail_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkNtfMail.CheckedChanged
		_EsNtfMail = chkNtfMail.Checked :   _Cfg.EsNtfMail = _EsNtfMail
		Scr_Mdo
	End Sub

	Private Sub CmdTstNtf_Click(sender As System.Object, e As System.EventArgs) Handles cmdTstNtf.Click
		TstNtf
	End Sub
	
	''' <summary>
	''' Envia correo electronico.
	''' </summary>
	''' <param name="MailSmtp">    Servidor SMTP para hacer el envío         </param>
	''' <param name="MailUsr">     Usuario que envía el correo.              </param>
	''' <param name="MailPsw">     Contraseña del Usuario que envía correo.  </param>
	''' <param name="From">        Quien Envia                               </param>
	''' <param name="LstTo">       Lista de salida separados por comas       </param>
	''' <param name="Subject">     Asunto del Email                          </param>
	''' <param name="Body">        Cuerpo Email                              </param>
	''' <param name="BodyHTML">    Cuerpo Email                              </param>
	''' <param name="LstBCC">      Lista de copias ocultas de salida separados por comas          </param>
	''' <param name="LstCC">       Lista de copias de salida separados por comas                  </param>
	''' <param name="Prio">        Prioridad del mensaje. Por defecto "Normal"                    </param>
	''' <param name="IsHTML">      Formato del body: "true" si es HTML, "false" si es texto plano </param>
	Private Sub SendEmail(MailSMTP As String,  MailUsr As String, MailPsw As String, From As String, LstTo As String,
 	                      Subject As String, Body As String , Optional BodyHTML As String = "", Optional LstBCC As String = "",
 	                      Optional LstCC As String = "", Optional Prio As Net.Mail.MailPriority = Net.Mail.MailPriority.Normal,
 	                      Optional IsHTML As Boolean = False)

		' Sends one message with both a plain-text and an HTML alternate view over SMTP port 587
		' with TLS and the given credentials. Address lists are comma-separated with spaces
		' removed. Empty lists are skipped, but each entry in a non-empty list becomes a
		' MailAddress, so entries must not be empty.
		Dim Msg As New Net.Mail.MailMessage 

		Dim LstBCCd As String() = LstBCC.Replace(" ", "").Split(",")
		Dim LstCCd As String() = LstCC.Replace(" ", "").Split(",")
		Dim LstTod As String() = LstTo.Replace(" ", "").Split(",")
		Dim BodyTxt As Net.Mail.AlternateView = Net.Mail.AlternateView.CreateAlternateViewFromString(Body, Nothing, "text/plain")
	
		' When no HTML body is given, the plain text is also used as the HTML view.
		If String.IsNullOrEmpty(BodyHTML) Then BodyHTML = Body
		Dim BodyWeb As Net.Mail.AlternateView = Net.Mail.AlternateView.CreateAlternateViewFromString(BodyHTML, Nothing, "text/html")

		With Msg
			.From = New Net.Mail.MailAddress(From)

			If Not String.IsNullOrEmpty(LstTo) Then
				For Each DirMail As String In LstTod
					.To.Add(New Net.Mail.MailAddress(DirMail))
				Next
			End If

			If Not String.IsNullOrEmpty(LstCC) Then
				For Each DirMail As String In LstCCd
					.CC.Add(New Net.Mail.MailAddress(DirMail))
				Next
			End If

			If Not String.IsNullOrEmpty(LstBCC) Then
				For Each DirMail As String In LstBCCd
					.Bcc.Add(New Net.Mail.MailAddress(DirMail))
				Next
			End If

			.AlternateViews.Add(BodyTxt)
			.AlternateViews.Add(BodyWeb)
			.Subject = Subject
			.Priority = Prio
			.IsBodyHtml = IsHTML

		End With

		Dim Smtp As New Net.Mail.SmtpClient(MailSMTP)

		Try
			' Submission port with STARTTLS: SmtpClient cannot speak implicit TLS (465).
			Smtp.Port = 587
			Smtp.EnableSsl = True
			
			Smtp.Credentials = New System.Net.NetworkCredential(MailUsr, MailPsw)

			Smtp.Send(Msg)

		Catch ex As Net.Mail.SmtpException
			
			' Transient mailbox errors are retried once after 5 seconds; a second failure, like any
			' other error, reaches the caller.
			Select Case ex.StatusCode
					'do things for Smtp returned status codes
					Case Net.Mail.SmtpStatusCode.TransactionFailed, Net.Mail.SmtpStatusCode.MailboxUnavailable, Net.Mail.SmtpStatusCode.MailboxBusy
						Threading.Thread.Sleep(5000)
						Smtp.Send(Msg)
					Case Net.Mail.SmtpStatusCode.Ok
						WriteToEventLog("Mensaje enviado")
					Case Else
						WriteToEventLog(ex.StatusCode.ToString, , EventLogEntryType.Error)
						Throw
				End Select
			
		Catch ex As Exception
			_Logger.Error(ex)
			
			Throw ex
		Finally
			Msg.Dispose
			Smtp.Dispose
		End Try

	End Sub
	
	''' <summary>
	''' Builds a tab-separated text report and an HTML table with one row per database, showing
	''' backup, compression and copy status. An extra row follows with the message when the backup
	''' or the copy failed. Failures are reported, not thrown, so the backup run still finishes.
	''' </summary>
	Private Sub SendNtfEmail(StDB As Dictionary(Of String,StBak))
		
		Dim MsgTxt As New StringBuilder, MsgWeb As New StringBuilder
			
		Try
			
			St_Set("Enviando correo de notificación")
			
			MsgTxt.AppendLine( "Este es un correo automático de notificación de los respaldos de Lattice." & vbNewLine) 
               
 			MsgTxt.AppendLine ("BD" & vbTab &  "Fecha" & vbTab & "Respaldo" & vbTab & "Zip" & vbTab & "Copia")
            MsgTxt.AppendLine ("---------------------------------------")
			
			MsgWeb.AppendLine ("<font STYLE='font-family:Arial;font-size:9'>Este es un correo automático de notificación de los respaldos de Lattice.</font><BR>")
			
            MsgWeb.AppendLine ("<TABLE BORDER=1 STYLE='font-family:Arial;font-size:9'>")
            MsgWeb.AppendLine ("<TR>")
            MsgWeb.AppendLine ("<TH>BD</TH><TH>Fecha</TH><TH>Respaldo</TH><TH>Zip</TH><TH>Copia</TH>")
            MsgWeb.AppendLine ("</TR>")
			
			For Each NomDB As String In StDB.Keys
			
				MsgTxt.AppendLine($"{NomDB}" & vbTab & $"{StDB(NomDB).FchHrsExe:dd/MM/yyy hh:mm:ss}" & vbTab & IIf(StDB(NomDB).St, "Ok", "Error") & vbTab & IIf(StDB(NomDB).StZip, "Ok", "Error") & vbTab & IIf(StDB(NomDB).StCopA, "Ok", "Error"))
				
				If Not StDB(NomDB).St Then
					MsgTxt.AppendLine($"Error Respaldo: {StDB(NomDB).Err}" )
				End If

				If Not StDB(NomDB).StCopA Then
					MsgTxt.AppendLine($"Error Copia: {StDB(NomDB).ErrCopA}" )
				End If
				
				MsgWeb.AppendLine ("<TR>")
                MsgWeb.AppendLine ($"<TD>{NomDB}</TD><TD>{StDB(NomDB).FchHrsExe:dd/MM/yyy hh:mm:ss}</TD><TD>{IIf(StDB(NomDB).St, "<font color='Green'>Ok</font>", "<font color='Red'>Error</font>")}</TD><TD>{IIf(StDB(NomDB).StZip, "<font color='Green'>Ok</font>", "<font color='Red'>Error</font>")}</TD><TD>{IIf(StDB(NomDB).StCopA, "<font color='Green'>Ok</font>", "<font color='Red'>Error</font>")}</TD>")
				MsgWeb.AppendLine ("</TR>")
				
				If Not StDB(NomDB).St Then
					MsgWeb.AppendLine ("<TR>")
                    MsgWeb.AppendLine ($"<TD COLSPAN=5>Error Respaldo: <font color='red'>{StDB(NomDB).Err}</font></TD>")
                    MsgWeb.AppendLine ("</TR>")
				End If
				
				If Not StDB(NomDB).StCopA Then
					MsgWeb.AppendLine ("<TR>")
                    MsgWeb.AppendLine ($"<TD COLSPAN=5>Error Copia: <font color='red'>{StDB(NomDB).ErrCopA}</font></TD>")
                    MsgWeb.AppendLine ("</TR>")
				End If
				
			Next

            MsgWeb.AppendLine ("</TABLE>")
			
			SendEmail(_MailSMTP, _MailUsr, _MailPsw, "avisos@correo.example", _NtfA, "Notificación de Respaldo Lattice", MsgTxt.ToString, MsgWeb.ToString,,, Net.Mail.MailPriority.Normal, True)	
		
		Catch ex As Exception
			
			If _EsBatch Then
				_Logger.Error(ex)
				
				WriteToEventLog(ex.ToString, , EventLogEntryType.Error)
			Else
				MsgBox($"Error: {ex.Message}. ErrorI: {ex.InnerException?.Message}.{vbNewLine}{vbNewLine}{ex.ToString}", MsgBoxStyle.Critical)
			End If
			
		End Try

    End Sub
	
	''' <summary>
	''' Sends a test message naming the server to the notification addresses, using the same SMTP
	''' settings as the real notifications.
	''' </summary>
	Private Sub TstNtf
		
		Dim MsgTxt As New StringBuilder, MsgWeb As New StringBuilder
		
		St_Set("Enviando correo de notificación")
		
		MsgTxt.AppendFormat("Correo de Prueba desde {0}", _NomSrv)
		MsgWeb.AppendFormat("Correo de Prueba desde <STRONG>{0}</STRONG>", _NomSrv)
		
		Try
		
		SendEmail(_MailSMTP, _MailUsr, _MailPsw, "soporte@correo.example", _NtfA, "Prueba de Notificación de Respaldo Lattice", MsgTxt.ToString, MsgWeb.ToString,,, Net.Mail.MailPriority.Normal, True)
		
		St_Set("Correo de prueba enviado")
		
		Catch ex As Exception
		
			_Logger.Error(ex)
			
			If _EsBatch Then 
				WriteToEventLog(ex.ToString, , EventLogEntryType.Error)
			Else
				WriteToEventLog(ex.ToString, , EventLogEntryType.Error)
				MsgBox(ex.ToString, MsgBoxStyle.Critical)
			End If
			
		End Try
		
    End Sub

	''' <summary>
	''' Updates the notification addresses; Scr_Mdo then enables the test button only while the box
	''' holds text.
	''' </summary>
	Private Sub TxtNftA_TextChanged(sender As Object, e As EventArgs) Handles txtNftA.TextChanged
		_NtfA = txtNftA.Text : _Cfg.NtfA = _NtfA
		Scr_Mdo
	End Sub

	Private Sub txtLstDbAdc_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtLstDbAdc.TextChanged
		_Cfg.LstDbAdc = txtLstDbAdc.Text : _LstDbAdc = _Cfg.LstDbAdc
		Scr_Mdo
	End Sub
	
	#End Region
	
End Class
