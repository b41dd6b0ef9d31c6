Imports Dalrenix
Imports TaskScheduler

''' <summary>
''' The window, its settings and dialogs, the scheduled tasks and the event log.
''' </summary>
Public Class WindowTests

	<Fact>
	Public Sub StartShowsTheRegistryValuesAndOffersSqlForA2008Server()
		Dim Frm As SQLBakLite = NewForm(New Cfg With {.EsComp = True})

		Assert.Equal(Server, Frm.txtnomSrv.Text)
		Assert.Equal("Lattice", Frm.txtNomDB.Text)
		Assert.True(Frm.rbtFmtZip.Checked)
		Assert.True(Frm.rbtFmtSQL.Enabled)
		Frm.Close()
	End Sub

	<Fact>
	Public Sub FirstStartTakesTheDefaultsAndExitSavesThem()
		Dim Frm As SQLBakLite = NewForm()
		Assert.True(Frm.rbtFmtZip.Checked)
		Assert.Equal(5D, Frm.udDsBak.Value)
		Frm.chkCopA.Checked = True

		Frm.mnuSal.PerformClick()

		Assert.True(Frm.IsDisposed)
		Dim Saved As Cfg = Cfg.Dz(CfgPath)
		Assert.True(Saved.EsCopA)
		Assert.Equal("a -ep", Saved.PmtWinRAR)
	End Sub

	<Fact>
	Public Sub SavedOptionsAreShownAtTheNextStart()
		Dim Frm As SQLBakLite = NewForm()
		Frm.asNomArchBak.SelArch = "/respaldos/{0}.bak"
		Frm.chkEsCompBak.Checked = True : Frm.rbtFmtRAR.Checked = True : Frm.chkBrrBak.Checked = True
		Frm.chkEsIclDbAdc.Checked = True : Frm.txtLstDbAdc.Text = "Extra"
		Frm.chkCopA.Checked = True : Frm.psFldrCopA.SelPth = Copia : Frm.chkAnxFchNom.Checked = True
		Frm.chkBrrDsBak.Checked = True : Frm.udDsBak.Value = 9
		Frm.chkNtfMail.Checked = True : Frm.txtNftA.Text = "avisos@correo.example"

		Frm.toolCfgGrd.PerformClick()

		Assert.Equal("Configuración guardada...", Frm.lblStMsg.Text)
		Assert.Equal(SQLBakLite.FmtComp.RAR, Cfg.Dz(CfgPath).FmtComp)
		Frm.Close()
		Frm = NewForm(Keep:=True)
		Assert.Equal("/respaldos/{0}.bak", Frm.asNomArchBak.SelArch)
		Assert.True(Frm.chkEsCompBak.Checked And Frm.rbtFmtRAR.Checked And Frm.chkBrrBak.Checked And Frm.chkEsIclDbAdc.Checked)
		Assert.Equal("Extra", Frm.txtLstDbAdc.Text)
		Assert.True(Frm.chkCopA.Checked And Frm.chkAnxFchNom.Checked And Frm.chkBrrDsBak.Checked And Frm.chkNtfMail.Checked)
		Assert.Equal(Copia, Frm.psFldrCopA.SelPth)
		Assert.Equal(9D, Frm.udDsBak.Value)
		Assert.Equal("avisos@correo.example", Frm.txtNftA.Text)
		Frm.Close()
	End Sub

	<Fact>
	Public Sub ControlsFollowTheOptions()
		Dim Frm As SQLBakLite = NewForm()
		Assert.False(Frm.rbtFmtZip.Enabled Or Frm.rbtFmtRAR.Enabled)
		Assert.False(Frm.psFldrCopA.Enabled Or Frm.chkAnxFchNom.Enabled)
		Assert.False(Frm.txtNftA.Enabled Or Frm.cmdTstNtf.Enabled)

		Frm.chkEsCompBak.Checked = True
		Frm.chkCopA.Checked = True
		Frm.chkNtfMail.Checked = True

		Assert.True(Frm.rbtFmtZip.Enabled And Frm.rbtFmtRAR.Enabled)
		Assert.True(Frm.psFldrCopA.Enabled And Frm.chkAnxFchNom.Enabled)
		Assert.True(Frm.txtNftA.Enabled)
		Assert.False(Frm.cmdTstNtf.Enabled)
		Frm.txtNftA.Text = "avisos@correo.example"
		Assert.True(Frm.cmdTstNtf.Enabled)
		Frm.Close()
	End Sub

	<Fact>
	Public Sub FileNameGetsBakWhenTheSelectorLosesFocus()
		Dim Frm As SQLBakLite = NewForm()
		Dim Leave As System.Action = Sub()
			                      Frm.asNomArchBak.Controls(0).Focus()
			                      Frm.txtLstDbAdc.Focus()
		                      End Sub

		Frm.asNomArchBak.SelArch = "/respaldos/{0}" : Leave()
		Assert.Equal("/respaldos/{0}.bak", Frm.asNomArchBak.SelArch)
		Frm.asNomArchBak.SelArch = "/respaldos/{0}.BAK" : Leave()
		Assert.Equal("/respaldos/{0}.BAK", Frm.asNomArchBak.SelArch)
		Frm.Close()
	End Sub

	<Fact>
	Public Sub RarDialogSavesAtOnceAndShowsTheStoredValues()
		Dim Frm As SQLBakLite = NewForm()

		Dialogs(AddressOf Frm.cmdRARPpds.PerformClick, Sub(Dlg As DlgCfgRAR)
			                                                   Assert.EndsWith("WinRAR.exe", Dlg.RutWinRAR)
			                                                   Assert.Equal("a -ep", Dlg.PmtWinRAR)
			                                                   Dlg.RutWinRAR = WinRAR : Dlg.PmtWinRAR = " a -ep -v10k "
			                                                   Dlg.DialogResult = DialogResult.OK
		                                                   End Sub)

		Assert.Equal(WinRAR, Cfg.Dz(CfgPath).RutWinRAR)
		Assert.Equal("a -ep -v10k", Cfg.Dz(CfgPath).PmtWinRAR)
		Dialogs(AddressOf Frm.cmdRARPpds.PerformClick, Sub(Dlg As DlgCfgRAR)
			                                                   Assert.Equal(WinRAR, Dlg.RutWinRAR)
			                                                   Dlg.RutWinRAR = "/otro"
			                                                   Dlg.DialogResult = DialogResult.Cancel
		                                                   End Sub)
		Assert.Equal(WinRAR, Cfg.Dz(CfgPath).RutWinRAR)
		Frm.Close()
	End Sub

	<Fact>
	Public Sub AddTaskRegistersADailyRunWithB()
		Dim Frm As SQLBakLite = NewForm()
		Dim Ini As Date = #2027-01-05 23:30:00#

		Dialogs(AddressOf Frm.toolTskAgr.PerformClick, Sub(Dlg As DlgTskAgr)
			                                                   Dlg.txtNomTsk.Text = "Respaldo Lattice" : Dlg.txtDscTsk.Text = "Diario"
			                                                   Dlg.txtUsr.Text = "backup" : Dlg.txtPsw.Text = "clave"
			                                                   Dlg.dtpIni.Value = Ini
			                                                   Dlg.cmdOK.PerformClick()
		                                                   End Sub)
		Frm.Close()

		Dim Tsk As IRegisteredTask = Tasks.GetAll("\", False).Cast(Of IRegisteredTask).Single(Function(T) T.Name = "Respaldo Lattice")
		Dim Exe As IExecAction = Tsk.Definition.Actions(1)
		Assert.Equal(ExePath, Exe.Path)
		Assert.Equal("-B", Exe.Arguments)
		Assert.Equal(_TASK_TRIGGER_TYPE2.TASK_TRIGGER_DAILY, Tsk.Definition.Triggers(1).Type)
		Assert.Equal("2027-01-05T23:30:00", Tsk.Definition.Triggers(1).StartBoundary)
	End Sub

	<Fact>
	Public Sub TasksAreListedByFolderHiddenOnlyWhenAskedAndDeleted()
		Env.Init()
		For Each Hidden As Boolean In {False, True}
			Dim St As New ScheduledTask With {.FolderLocation = "\", .Name = $"Oculta{Hidden}", .IsHidden = Hidden, .Compatibility = _TASK_COMPATIBILITY.TASK_COMPATIBILITY_V2,
			                                  .Trigger = New Trigger With {.TriggerType = _TASK_TRIGGER_TYPE2.TASK_TRIGGER_DAILY, .StartBoundaryDate = Now},
			                                  .Action = New Dalrenix.Action With {.ActionType = _TASK_ACTION_TYPE.TASK_ACTION_EXEC, .ExecutableProgramPath = ExePath}}
			Assert.True(Tasks.CreateUpdateTask(St))
		Next
		Dim Names = Function(Hidden As Boolean) Tasks.GetAll("\", Hidden).Cast(Of IRegisteredTask).Select(Function(T) T.Name).ToList

		Assert.Contains("OcultaFalse", Names(False))
		Assert.DoesNotContain("OcultaTrue", Names(False))
		Assert.Contains("OcultaTrue", Names(True))
		Assert.ThrowsAny(Of Exception)(Function() Tasks.GetAll("\NoExiste", True))
		Assert.True(Tasks.DeleteTask("\", "OcultaTrue"))
		Assert.False(Tasks.DeleteTask("\", "OcultaTrue"))
		Assert.DoesNotContain("OcultaTrue", Names(True))
	End Sub

	<Fact>
	Public Sub AboutShowsTheTitleAndVersion()
		Dim Frm As SQLBakLite = NewForm()

		Dim Dlg As Form = Dialogs(AddressOf Frm.mnuAbt.PerformClick).Single

		Assert.IsType(Of DlgAbt)(Dlg)
		Assert.Contains("SQLBak Lite", Dlg.Text)
		Assert.Contains("Versión 1.0.0.0", Dlg.Controls(0).Text)
		Frm.Close()
	End Sub

	<Fact>
	Public Sub EventLogEntriesAreWrittenUnderTheirSource()
		Env.Init()

		Assert.True(SQLBakLite.WriteToEventLog("Entrada de prueba"))
		Assert.Contains("Entrada de prueba", EventTexts())
		Assert.True(Directory.Exists(Path.Combine(EventDir, "Application", "Lattice - SQLBakLite")))
		Assert.False(SQLBakLite.WriteToEventLog("Sin origen", ""))
	End Sub
End Class
