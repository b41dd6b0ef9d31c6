Imports Dalrenix

''' <summary>
''' RAR compression through the WinRAR stand-in, and the notification mail.
''' </summary>
Public Class RarMailTests

	<Fact>
	Public Sub RarBackupIsCopiedAndTheBakDeleted()
		Dim C As Cfg = BakCfg(SQLBakLite.FmtComp.RAR)
		C.EsBrrBak = True
		Dim Frm As SQLBakLite = NewForm(C)

		Frm.toolBak.PerformClick()
		Frm.Close()

		Assert.Equal({"Lattice.rar"}, Names(Bak))
		Assert.Equal({"Lattice.rar"}, Names(Copia))
		Assert.Equal(DbBytes("Lattice"), Unpack(Path.Combine(Copia, "Lattice.rar")))
	End Sub

	<Fact>
	Public Sub RarVolumesAreAllCopied()
		Dim C As Cfg = BakCfg(SQLBakLite.FmtComp.RAR)
		C.PmtWinRAR = "a -ep -v10k"
		Dim Frm As SQLBakLite = NewForm(C)

		Frm.toolBak.PerformClick()
		Frm.Close()

		Dim Vols As String() = {"Lattice.part1.rar", "Lattice.part2.rar", "Lattice.part3.rar"}
		Assert.Equal(Vols, Names(Copia))
		Assert.Equal(DbBytes("Lattice"), Unpack(Vols.Select(Function(V) Path.Combine(Copia, V)).ToArray))
	End Sub

	<Fact>
	Public Sub MissingWinRARIsACompressionErrorAndTheBakStays()
		Dim C As Cfg = BakCfg(SQLBakLite.FmtComp.RAR)
		C.EsBrrBak = True : C.RutWinRAR = Path.Combine(Root, "WinRAR", "WinRAR.exe")
		Dim Frm As SQLBakLite = NewForm(C)

		Dim Msg As Form = Dialogs(AddressOf Frm.toolBak.PerformClick).Single
		Frm.Close()

		Assert.StartsWith("Error comprimiendo respaldo.", MsgText(Msg))
		Assert.Equal({"Lattice.bak"}, Names(Bak))
		Assert.Empty(Names(Copia))

		' WinRAR ending with an error code, here for a switch it does not know, is one too.
		C.RutWinRAR = WinRAR : C.PmtWinRAR = "a -ep -zz"
		Frm = NewForm(C)
		Dialogs(AddressOf Frm.toolBak.PerformClick)
		Frm.Close()

		Assert.Equal({"Lattice.bak"}, Names(Bak))
		Assert.Empty(Names(Copia))
		Assert.Contains("WinRAR terminó con el código 7", EventTexts)
	End Sub

	<Fact>
	Public Sub UnattendedRunWithoutWinRAREndsAndReportsIt()
		Dim C As Cfg = BakCfg(SQLBakLite.FmtComp.RAR)
		C.RutWinRAR = Path.Combine(Root, "WinRAR", "WinRAR.exe") : C.EsNtfMail = True : C.NtfA = "avisos@correo.example"

		Dim Log As String = RunBatch(C)

		Assert.Contains("Error comprimiendo respaldo.", Log)
		Assert.Equal({"Lattice.bak"}, Names(Bak))
		Assert.Matches("<TD>Lattice</TD><TD>[^<]+</TD><TD><font color=3D'Green'>Ok</font></TD><TD><font color=3D'Red'>Error</font></TD>", Mails.Single)
	End Sub

	<Fact>
	Public Sub TestMailReachesEveryAddress()
		Dim C As Cfg = BakCfg(SQLBakLite.FmtComp.Zip)
		C.EsNtfMail = True : C.NtfA = "uno@correo.example, dos@correo.example"
		Dim Frm As SQLBakLite = NewForm(C)

		Assert.Empty(Dialogs(AddressOf Frm.cmdTstNtf.PerformClick))
		Frm.Close()

		Assert.Equal("Correo de prueba enviado", Frm.lblStMsg.Text)
		Dim Mail As String = Mails.Single
		Assert.Contains("X-RcptTo: uno@correo.example, dos@correo.example", Mail)
		Assert.Contains($"Correo de Prueba desde {Server}", Mail)

		' A mail the server refuses, here for a wrong password, is shown as an error.
		C.MailPsw = "mala"
		Frm = NewForm(C)
		Dim Msg As Form = Dialogs(AddressOf Frm.cmdTstNtf.PerformClick).Single
		Frm.Close()

		Assert.Contains("5.7.8 Authentication credentials invalid", MsgText(Msg))
		Assert.NotEqual("Correo de prueba enviado", Frm.lblStMsg.Text)
		Assert.Empty(Mails)
	End Sub

	<Fact>
	Public Sub BackupReportNamesTheDatabaseAndItsResults()
		Dim C As Cfg = BakCfg(SQLBakLite.FmtComp.Zip)
		C.EsNtfMail = True : C.NtfA = "avisos@correo.example"
		Dim Frm As SQLBakLite = NewForm(C)

		Frm.toolBak.PerformClick()
		Frm.Close()

		Dim Mail As String = Mails.Single
		Assert.Contains("Notificaci=C3=B3n=20de=20Respaldo=20Lattice", Mail)
		Assert.Contains("Lattice" & vbTab & $"{Now:dd/MM/yyy}", Mail)
		Assert.Matches("<TD>Lattice</TD><TD>[^<]+</TD>(<TD><font color=3D'Green'>Ok</font></TD>){3}", Mail)
		Assert.DoesNotContain("Error", Mail)
	End Sub

	<Fact>
	Public Sub AnAddressThatIsNotOneIsReportedAndTheBackupStillCounts()
		Dim C As Cfg = BakCfg(SQLBakLite.FmtComp.Zip)
		C.EsNtfMail = True : C.NtfA = "no es un correo"
		Dim Frm As SQLBakLite = NewForm(C)

		Dim Msg As Form = Dialogs(AddressOf Frm.toolBak.PerformClick).Single
		Frm.Close()

		Assert.StartsWith("Error: ", MsgText(Msg))
		Assert.Equal({"Lattice.zip"}, Names(Copia))
		Assert.Empty(Mails)
	End Sub
End Class
