Imports System.Diagnostics
Imports System.Reflection
Imports SharpCompress.Archives

''' <summary>
''' What the tests run in: the SQL Server and SMTP stand-ins started once, the registry values that
''' point at them, the event log and the task store in a folder of their own, and helpers that start
''' the window as the program does.
''' </summary>
Module Env
	Public ReadOnly Root As String = Path.Combine(Path.GetTempPath, $"sqlbaklite-tests-{Process.GetCurrentProcess.Id}")
	Public ReadOnly Repo As String = FindRepo(AppDomain.CurrentDomain.BaseDirectory)
	Public ReadOnly ExePath As String = GetType(Dalrenix.SQLBakLite).Assembly.Location
	Public ReadOnly CfgPath As String = Path.Combine(Path.GetDirectoryName(ExePath), "CFG.XML")
	Public ReadOnly Data As String = Path.Combine(Root, "data")
	Public ReadOnly Bak As String = Path.Combine(Root, "bak")
	Public ReadOnly Copia As String = Path.Combine(Root, "copia")
	Public ReadOnly EventDir As String = Path.Combine(Root, "eventlog")
	Public ReadOnly MailDir As String = Path.Combine(Root, "mail", "new")
	Public ReadOnly WinRAR As String = Path.Combine(Repo, "stubs", "winrar")
	Public Server As String
	Private _Sql, _Smtp As Process
	Private _Started As Boolean

	Private Function FindRepo(Dir As String) As String
		Do Until Directory.Exists(Path.Combine(Dir, "stubs"))
			Dir = Path.GetDirectoryName(Dir.TrimEnd("/"c))
		Loop
		Return Dir
	End Function

	''' <summary>
	''' Starts a server that ends when its standard input closes, that is when this process ends.
	''' </summary>
	Private Function Start(Cmd As String) As Process
		Return Process.Start(New ProcessStartInfo("bash", $"-c '/usr/bin/python3 {Cmd} & read; kill $!'") With {
			                     .UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True})
	End Function

	''' <summary>
	''' Writes the registry values as the product does, through stubs/registry.sh, into the given
	''' store of Mono's registry.
	''' </summary>
	Public Sub WriteRegistry(Store As String, Db As String, Psw As String)
		Dim P As New ProcessStartInfo("bash", $"""{Repo}/stubs/registry.sh"" ""{Server}"" ""{Db}"" sa ""{Psw}""") With {.UseShellExecute = False}
		P.EnvironmentVariables("MONO_REGISTRY_PATH") = Store
		Process.Start(P).WaitForExit()
	End Sub

	Public Sub Init()
		If _Started Then Return
		_Started = True
		If Directory.Exists(Root) Then Directory.Delete(Root, True)
		Directory.CreateDirectory(Data)
		For Each Db As String In {"master", "model", "msdb", "Lattice", "Extra"}
			Dim Bytes(30000) As Byte
			Call New Random(Db.Length).NextBytes(Bytes)
			File.WriteAllBytes(Path.Combine(Data, $"{Db}.mdf"), Bytes)
		Next

		_Sql = Start($"""{Repo}/stubs/sqlserver.py"" --port 0 --data ""{Data}"" --user sa --password secret")
		Server = _Sql.StandardOutput.ReadLine.Replace("listening on ", "")
		Dim Cert As String = Path.Combine(Root, "smtp.crt")
		_Smtp = Start($"""{Repo}/stubs/smtpserver.py"" --port 587 --mail ""{Path.Combine(Root, "mail")}"" --cert ""{Cert}"" --user avisos --password secret")
		_Smtp.StandardOutput.ReadLine()
		' The mail server's certificate is trusted through a Mono store of the tests' own.
		Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(Root, "config"))
		Process.Start(New ProcessStartInfo("cert-sync", $"--user ""{Cert}""") With {.UseShellExecute = False, .RedirectStandardOutput = True}).WaitForExit()

		Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(Root, "registry"))
		Environment.SetEnvironmentVariable("MONO_EVENTLOG_TYPE", $"local:{EventDir}")
		Environment.SetEnvironmentVariable("TASKSCHEDULER_DIR", Path.Combine(Root, "tasks"))
		WriteRegistry(Path.Combine(Root, "registry"), "Lattice", "secret")
	End Sub

	''' <summary>
	''' Empties the backup, copy and mail folders and writes CFG.XML (none for Nothing).
	''' </summary>
	Public Sub Prepare(Cfg As Dalrenix.Cfg)
		Init()
		For Each Dir As String In {Bak, Copia}
			If Directory.Exists(Dir) Then Directory.Delete(Dir, True)
			Directory.CreateDirectory(Dir)
		Next
		If Directory.Exists(MailDir) Then Array.ForEach(Directory.GetFiles(MailDir), AddressOf File.Delete)
		File.Delete(CfgPath)
		Cfg?.Sz(CfgPath)
	End Sub

	''' <summary>
	''' Opens the window as the program does, with the given settings unless Keep.
	''' </summary>
	Public Function NewForm(Optional Cfg As Dalrenix.Cfg = Nothing, Optional Keep As Boolean = False) As Dalrenix.SQLBakLite
		If Keep Then Init() Else Prepare(Cfg)
		Dim Frm As New Dalrenix.SQLBakLite
		Frm.Show()
		Return Frm
	End Function

	''' <summary>
	''' The settings of a backup to Bak, copied to Copia.
	''' </summary>
	Public Function BakCfg(Fmt As Dalrenix.SQLBakLite.FmtComp) As Dalrenix.Cfg
		Return New Dalrenix.Cfg With {.NomArchBak = Path.Combine(Bak, "{0}.bak"), .FmtComp = Fmt, .EsComp = True,
		                              .EsCopA = True, .FldrCopA = Copia, .MailSMTP = "localhost", .MailUsr = "avisos",
		                              .MailPsw = "secret", .RutWinRAR = WinRAR}
	End Function

	''' <summary>
	''' Runs Click and hands each dialog that it opens to Act (by default: close it); returns them.
	''' </summary>
	Public Function Dialogs(Click As System.Action, Optional Act As System.Action(Of Form) = Nothing) As List(Of Form)
		Dim Seen As New List(Of Form)
		Dim T As New Timer With {.Interval = 100}
		AddHandler T.Tick, Sub()
			                   For Each Dlg As Form In Application.OpenForms.Cast(Of Form).Where(Function(F) F.Modal And Not Seen.Contains(F)).ToList
				                   Seen.Add(Dlg)
				                   If Act Is Nothing Then Dlg.Close() Else Act(Dlg)
			                   Next
		                   End Sub
		T.Start()
		Click()
		T.Stop()
		Return Seen
	End Function

	''' <summary>
	''' The text of a message box.
	''' </summary>
	Public Function MsgText(Dlg As Form) As String
		Return Dlg.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Dlg)
	End Function

	''' <summary>
	''' Runs SQLBakLite.exe -B, with the given registry store and at the given clock time (faketime), to
	''' its end; returns its event log.
	''' </summary>
	Public Function RunBatch(Cfg As Dalrenix.Cfg, Optional Store As String = Nothing, Optional Clock As String = Nothing) As String
		Prepare(Cfg)
		Dim Log As String = Path.Combine(Root, $"eventlog-{Guid.NewGuid}")
		Dim P As New ProcessStartInfo("mono", $"""{ExePath}"" -B") With {.UseShellExecute = False}
		If Clock IsNot Nothing Then P.Arguments = $"""{Clock}"" mono {P.Arguments}" : P.FileName = "faketime"
		P.EnvironmentVariables("MONO_EVENTLOG_TYPE") = $"local:{Log}"
		If Store IsNot Nothing Then P.EnvironmentVariables("MONO_REGISTRY_PATH") = Store
		Using Run As Process = Process.Start(P)
			Assert.True(Run.WaitForExit(120000), "-B did not end")
			Assert.Equal(0, Run.ExitCode)
		End Using
		Return EventTexts(Log)
	End Function

	''' <summary>
	''' The texts of the event log entries kept in Dir.
	''' </summary>
	Public Function EventTexts(Optional Dir As String = Nothing) As String
		Dir = If(Dir, EventDir)
		If Not Directory.Exists(Dir) Then Return ""
		Return String.Join(vbLf, Directory.GetFiles(Dir, "*.log", SearchOption.AllDirectories).OrderBy(Function(F) Val(Path.GetFileName(F))).Select(AddressOf File.ReadAllText))
	End Function

	''' <summary>
	''' The names of the files in Dir, in order.
	''' </summary>
	Public Function Names(Dir As String) As String()
		Return Directory.GetFiles(Dir).Select(AddressOf Path.GetFileName).OrderBy(Function(N) N, StringComparer.Ordinal).ToArray
	End Function

	''' <summary>
	''' The mails received since Prepare, their quoted-printable lines joined.
	''' </summary>
	Public Function Mails() As String()
		Return Directory.GetFiles(MailDir).Select(Function(F) File.ReadAllText(F).Replace("=" & vbLf, "").Replace("=" & vbCrLf, "")).ToArray
	End Function

	''' <summary>
	''' The one file kept in an archive, or in a set of RAR volumes.
	''' </summary>
	Public Function Unpack(ParamArray Vols As String()) As Byte()
		Using Arch As IArchive = ArchiveFactory.Open(Vols.Select(Function(V) New FileInfo(V))), Ms As New MemoryStream
			Arch.Entries.Single.WriteTo(Ms)
			Return Ms.ToArray
		End Using
	End Function

	''' <summary>
	''' What the database Db holds.
	''' </summary>
	Public Function DbBytes(Db As String) As Byte()
		Return File.ReadAllBytes(Path.Combine(Data, $"{Db}.mdf"))
	End Function
End Module
