Imports Dalrenix

''' <summary>
''' Backups through the SQL Server stand-in, from the window and unattended.
''' </summary>
Public Class BackupTests

	<Fact>
	Public Sub ZipBackupIsCopiedWithTheDateAndTheBakDeleted()
		Dim C As Cfg = BakCfg(SQLBakLite.FmtComp.Zip)
		C.EsAnxFchNom = True : C.EsBrrBak = True
		Dim Frm As SQLBakLite = NewForm(C)

		Frm.toolBak.PerformClick()
		Frm.Close()

		Assert.Equal({"Lattice.zip"}, Names(Bak))
		Assert.Equal(DbBytes("Lattice"), Unpack(Path.Combine(Bak, "Lattice.zip")))
		Dim Cop As String = Assert.Single(Names(Copia))
		Assert.Matches($"^Lattice\.{Now:yyyyMMdd}-\d{{4}}\.zip$", Cop)
		Assert.Equal(DbBytes("Lattice"), Unpack(Path.Combine(Copia, Cop)))
	End Sub

	<Fact>
	Public Sub MenuBacksUpInSqlFormatAndCopiesTheBakItself()
		Dim Frm As SQLBakLite = NewForm(BakCfg(SQLBakLite.FmtComp.SQL))

		Frm.mnuExeBak.PerformClick()
		Frm.Close()

		Assert.Equal({"Lattice.bak"}, Names(Bak))
		Assert.Equal(DbBytes("Lattice"), File.ReadAllBytes(Path.Combine(Copia, "Lattice.bak")))
	End Sub

	<Fact>
	Public Sub RetentionDeletesOnlyCopiesOlderThanTheDays()
		Dim C As Cfg = BakCfg(SQLBakLite.FmtComp.Zip)
		C.EsBrrDsBak = True : C.DsBak = 3
		Dim Frm As SQLBakLite = NewForm(C)
		For Each Ds As Integer In {4, 2}
			Dim Old As String = Path.Combine(Copia, $"Lattice.{Ds}.zip")
			File.WriteAllText(Old, "")
			File.SetLastWriteTime(Old, Now.AddDays(-Ds))
		Next

		Frm.toolBak.PerformClick()
		Frm.Close()

		Assert.Equal({"Lattice.2.zip", "Lattice.zip"}, Names(Copia))
	End Sub

	<Fact>
	Public Sub ExtraDatabasesGoFirstBesideTheMainOneAndAMissingOneIsReported()
		Dim C As Cfg = BakCfg(SQLBakLite.FmtComp.Zip)
		C.EsIclDbAdc = True : C.LstDbAdc = " Extra ,Nope"
		Dim Frm As SQLBakLite = NewForm(C)

		Dim Msg As Form = Dialogs(AddressOf Frm.toolBak.PerformClick).Single
		Frm.Close()

		Assert.Contains("Cannot open database ""Nope""", MsgText(Msg))
		Dim Zips As String() = {"Extra.zip", "Lattice.zip", "master.zip", "model.zip", "msdb.zip"}
		Assert.Equal(Zips, Names(Copia))
		Assert.Equal(Zips.Concat({"Extra.bak", "Lattice.bak", "master.bak", "model.bak", "msdb.bak"}).OrderBy(Function(N) N, StringComparer.Ordinal), Names(Bak))
		Assert.Equal(DbBytes("msdb"), Unpack(Path.Combine(Bak, "msdb.zip")))
		Assert.True(File.GetLastWriteTime(Path.Combine(Bak, "Extra.zip")) <= File.GetLastWriteTime(Path.Combine(Bak, "Lattice.bak")))
	End Sub

	<Fact>
	Public Sub ConnectionTestSaysOkOrGivesTheLoginError()
		Dim Frm As SQLBakLite = NewForm()
		Frm.toolCnxTst.PerformClick()
		Assert.Equal("Conexión OK", Frm.lblStMsg.Text)
		Frm.Close()

		Dim Key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(SQLBakLite.wpyReg_SectionKey, True)
		Dim Psw As Object = Key.GetValue("PswBd")
		Key.SetValue("PswBd", Convert.ToBase64String(Text.Encoding.UTF8.GetBytes("mala")))
		Try
			Dim Msg As Form = Dialogs(Sub() Frm = NewForm()).Single
			Assert.Equal($"Error probando la conexión con {Server}.", MsgText(Msg))
			Assert.Contains("Login failed for user 'sa'.", Assert.ThrowsAny(Of Exception)(AddressOf Frm.toolCnxTst.PerformClick).Message)
			Frm.Close()
		Finally
			Key.SetValue("PswBd", Psw)
		End Try
	End Sub

	<Fact>
	Public Sub UnattendedRunBacksUpEverythingAndEnds()
		Dim C As Cfg = BakCfg(SQLBakLite.FmtComp.Zip)
		C.EsIclDbAdc = True : C.EsBrrBak = True : C.EsAnxFchNom = True

		Dim Log As String = RunBatch(C, , "2026-12-16 15:30:00")

		Assert.Equal({"Lattice.zip", "master.zip", "model.zip", "msdb.zip"}, Names(Bak))
		Assert.Equal(Names(Bak).Select(Function(N) N.Replace(".zip", ".20261216-1530.zip")), Names(Copia))
		Assert.Contains("Iniciando respaldo de Lattice", Log)
		Assert.True(Log.IndexOf("Iniciando respaldo de msdb") < Log.IndexOf("Iniciando respaldo de Lattice"))
	End Sub

	<Fact>
	Public Sub UnattendedRunWithAWrongPasswordLogsAndReportsTheLoginError()
		Dim Store As String = Path.Combine(Root, "registry-wrong")
		WriteRegistry(Store, "Lattice", "mala")
		Dim C As Cfg = BakCfg(SQLBakLite.FmtComp.Zip)
		C.EsNtfMail = True : C.NtfA = "avisos@correo.example"

		Dim Log As String = RunBatch(C, Store)

		Assert.Contains("Login failed for user 'sa'.", Log)
		Assert.Empty(Names(Bak))
		Assert.Empty(Names(Copia))
		Dim Mail As String = Mails.Single
		Assert.Contains("<TD>Lattice</TD>", Mail)
		Assert.Contains("<font color=3D'Red'>Error</font>", Mail)
		Assert.Contains("Error Respaldo: Login failed for user 'sa'.", Mail)
	End Sub
End Class
