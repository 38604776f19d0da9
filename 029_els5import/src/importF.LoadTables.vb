' Part of the import form: fills the table list, lets the user choose the two database files, and
' handles the escape button. LoadTables rebuilds lstTables from scratch, and some entries carry an
' ItemData value of -1, -2 or -3. The two indexed buttons of cmdElsDb each fill the matching
' txtElsDb box through DbSearch and store the result in DbFile0 or DbFile1. cmdEsc either cancels
' through CancelRequest or closes the form, depending on MousePointer.
Partial Friend Class importF
	Inherits System.Windows.Forms.Form
	
	Public WithEvents lstTables As System.Windows.Forms.ListBox
	Public WithEvents lblTitle As System.Windows.Forms.Label
	''' <summary>
	''' Index 0 and index 1 pair with the same-indexed boxes in txtElsDb.
	''' </summary>
	Public WithEvents cmdElsDb As Microsoft.VisualBasic.Compatibility.VB6.ButtonArray
	Public WithEvents txtElsDb As Microsoft.VisualBasic.Compatibility.VB6.TextBoxArray
	
	''' <summary>
	''' Clearing first means a repeated call never duplicates entries. The order of the Add calls
	''' fixes the order in the list.
	''' </summary>
	Private Sub LoadTables()
		With lstTables
			.Items.Clear()

            ' ELS_Config's ItemData depends on DO_CONFIG: -3 when it is set, -1 otherwise.
            ' ELS_VarConfig gets -3 in both branches.
            If DO_CONFIG Then
                .Items.Add(New Microsoft.VisualBasic.Compatibility.VB6.ListBoxItem("ELS_Config", -3))
                .Items.Add(New Microsoft.VisualBasic.Compatibility.VB6.ListBoxItem("ELS_VarConfig", -3))
            Else
                .Items.Add(New Microsoft.VisualBasic.Compatibility.VB6.ListBoxItem("ELS_Config", -1))
                .Items.Add(New Microsoft.VisualBasic.Compatibility.VB6.ListBoxItem("ELS_VarConfig", -3))
            End If
            .Items.Add(New Microsoft.VisualBasic.Compatibility.VB6.ListBoxItem("Mandanten", -2))

            .Items.Add(New Microsoft.VisualBasic.Compatibility.VB6.ListBoxItem("Zeitzonen", -2))
            .Items.Add(New Microsoft.VisualBasic.Compatibility.VB6.ListBoxItem("FTagKalender", -2))
            ' Plain string entries carry no ItemData, unlike the ListBoxItem entries around them.
            .Items.Add("Feiertage")
            .Items.Add("Ferientage")
            .Items.Add("Sommerzeit")

            .Items.Add(New Microsoft.VisualBasic.Compatibility.VB6.ListBoxItem("Device_Typen", -2))
            .Items.Add(New Microsoft.VisualBasic.Compatibility.VB6.ListBoxItem("ZE_Buchungen", -2))
            .Items.Add(New Microsoft.VisualBasic.Compatibility.VB6.ListBoxItem("DeviceNrX", -3))
            .Items.Add("Device_History")
            .Items.Add(New Microsoft.VisualBasic.Compatibility.VB6.ListBoxItem("Lines", -2))
            .Items.Add("Devices")
            .Items.Add("Device_Zuordnung")
            .Items.Add("MandantenDevice")
            .Items.Add(New Microsoft.VisualBasic.Compatibility.VB6.ListBoxItem("GruppenNrX", -3))
            .Items.Add("Gruppen")
            .Items.Add("Device_GpZuordnung")
            .Items.Add(New Microsoft.VisualBasic.Compatibility.VB6.ListBoxItem("SPS_Config", -2))
            .Items.Add(New Microsoft.VisualBasic.Compatibility.VB6.ListBoxItem("MFS_SPS_Zuordnung", -2))
            .Items.Add(New Microsoft.VisualBasic.Compatibility.VB6.ListBoxItem("SPS_Config_OEM", -2))
            .Items.Add(New Microsoft.VisualBasic.Compatibility.VB6.ListBoxItem("OEM_SPS_Zuordnung", -2))
            .Items.Add(New Microsoft.VisualBasic.Compatibility.VB6.ListBoxItem("SPS_Config_ACM", -2))
            .Items.Add(New Microsoft.VisualBasic.Compatibility.VB6.ListBoxItem("ACM_SPS_Zuordnung", -2))
            .Items.Add(New Microsoft.VisualBasic.Compatibility.VB6.ListBoxItem("Stamm_Typen", -2))
            .Items.Add(New Microsoft.VisualBasic.Compatibility.VB6.ListBoxItem("Transponder_Typen", -2))
            .Items.Add(New Microsoft.VisualBasic.Compatibility.VB6.ListBoxItem("StammNrX", -3))
            .Items.Add("Stamm_History")
            .Items.Add("Stamms")
            .Items.Add("Device_Rechte")
            .Items.Add("Device_TempRechte")
            .Items.Add("MandantenStamm")
            .Items.Add("Gruppen_Zuordnung")
            .Items.Add("Stamm_PicData")
            .Items.Add("Stamm_PicDataX")
            .Items.Add("Aufenthalt")
            .Items.Add("Ereignis_Nummern")
            .Items.Add("Ereignis_Infos")
            .Items.Add("Ereignis_Info_Devices")
            .Items.Add("Ereignisse")
            .Items.Add("Users")
            .Items.Add("Journal")
            .Items.Add("OnlineCmd_Failed")
            .Items.Add("OnlineCmd")
            .Items.Add("OnlineStat")
            .Items.Add("HandheldCmd")
            .Items.Add("HandheldStamm")
            .Items.Add("ZE_TransferDaten")
            .Items.Add("Device_OtherData")
            .Items.Add("Stamm_OtherData")

            ' SmartLine IO-Devices
            .Items.Add("IO_Device_Zuordnung")
            .Items.Add("IO_ZE_Device_Zuordnung")
            .Items.Add("IO_Device_InputDesc")
            .Items.Add("IO_Device_OutputDesc")

            .Items.Add("Stamm_GueltigX")
            .Items.Add(New Microsoft.VisualBasic.Compatibility.VB6.ListBoxItem("StammIndexNrX", -3))
            .Items.Add("Stamm_Blacklist")
        End With
    End Sub

    Private Sub cmdElsDb_Click(sender As System.Object, e As System.EventArgs) Handles cmdElsDb.Click
        ' GetIndex maps the clicked button back to its position in the array. Any index other than
        ' 0 takes the second branch below.
        Dim Index As Short = Me.cmdElsDb.GetIndex(sender)

        ' Putting Tag back into the title clears any text shown there earlier.
        lblTitle.Text = lblTitle.Tag

        If Index = 0 Then
            ' The first database is searched under DbPath0 with the pattern "els*" and flag True.
            ' The second uses DbPath1, the fixed name "els5" and flag False.
            DbFile0 = DbSearch(DbPath0, "els*", True)
            Me.txtElsDb(0).Text = DbFile0
        Else
            DbFile1 = DbSearch(DbPath1, "els5", False)
            Me.txtElsDb(1).Text = DbFile1
        End If
        ' From here on, any error from focusing or selecting the box is ignored, so the chosen
        ' file name stays in place.
        On Error Resume Next
        xSetFocus(Me.txtElsDb(Index))
        SetSelText(Me.txtElsDb(Index))
    End Sub

    Private Sub cmdEsc_Click(sender As System.Object, e As System.EventArgs) Handles cmdEsc.Click
        ' A non-default pointer (not 0) leads to cancelling instead of closing. The pointer
        ' becomes 11, the hourglass, and CancelRequest is raised for other code to check.
        If MousePointer <> 0 Then
            MousePointer = 11
            CancelRequest = True
        Else
            ' With the default pointer, Start_Notepad_Logfile is called before the form closes.
            Start_Notepad_Logfile()
            Me.Close()
        End If
    End Sub

End Class
