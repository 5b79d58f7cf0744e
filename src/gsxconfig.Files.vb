' Runs the file side of the configuration form: it tracks the current file path and an
' unsaved-changes flag, and shows both in the title bar and the save and apply controls. Opening
' goes from dlg_open through config_load into the shared XML document m_dom. Saving goes through
' file_save and file_save_as, which check file attributes and then call config_save to write
' m_dom. Form_Load must run first, since it sets the dialog filter that file_save_as copies and
' loads the built-in defaults into m_dom. Helpers at the end fill combo boxes with numeric ranges.
Imports System.Windows.Forms
Imports System.Xml


Partial Public Class gsxconfig
	Inherits System.Windows.Forms.Form

#Region "Event Handlers"
	''' <summary>
	''' Setting Handled to True drops the keystroke before the text box sees it.
	''' </summary>
	Private Sub PulsesTxtBoxKeyPress(ByVal sender As Object, _
	  ByVal evnt As KeyPressEventArgs) Handles ctl_pulses_per_mile.KeyPress
		' allow only backspace and 0-9 chars
		If Not IsNumeric(evnt.KeyChar) _
		  And Not evnt.KeyChar = ChrW(Keys.Back) Then
			evnt.Handled = True
		End If
	End Sub

	Private Sub BusIDKeyPress(ByVal sender As Object, _
	  ByVal evnt As KeyPressEventArgs) Handles ctl_busid.KeyPress
		' InStr gives a 1-based position, or 0 when the key is not in the list. The listed
		' characters cannot appear in Windows file names, and the bus ID becomes the default file
		' name in file_save_as.
		If &H0 <> InStr(1, """\/:*?<>|", evnt.KeyChar, CompareMethod.Text) Then
			evnt.Handled = True
		End If
	End Sub
#End Region

	''' <summary>
	''' Keeps the current path and only changes the flag, so the title and buttons update together.
	''' </summary>
	Public Sub file_dirty(ByVal dirty As Boolean)
		path_set(file_path, dirty)
	End Sub

	''' <summary>
	''' With "C:\cfg\bus12.gsxcfg" and dirty set, the title becomes "Configuration - bus12.gsxcfg
	''' (Changed)". Callers that pass only a path clear the dirty flag. Both separators are
	''' stripped, so Windows and slash-style paths give the same name.
	''' </summary>
	Public Sub path_set(ByVal path As String, Optional ByVal dirty As Boolean = False)
		Dim title As String = "Configuration"
		Dim i As Integer
		Dim file_name As String

		file_path = path
		file_is_dirty = dirty

		If 0 <> Len(path) Then
			file_name = path
			i = InStrRev(file_name, "\")
			If i > 0 Then
				file_name = Mid(file_name, i + 1)
			End If
			i = InStrRev(file_name, "/")
			If i > 0 Then
				file_name = Mid(file_name, i + 1)
			End If
			title = title & " - " & file_name
		End If

		If file_is_dirty Then
			title = title & " (Changed)"
		End If

		cmd_save.Enabled = True
		cmd_apply.Enabled = file_is_dirty
		mnu_save.Enabled = file_is_dirty

		Me.Text = title
	End Sub

	Private Function file_save_as(ByVal path As String) As Boolean
		Dim file_dlg As New SaveFileDialog
		Dim no_override As Boolean = True
		Dim msg As String
		Dim msg_style As Integer
		Dim msg_mask As Integer
		' This local hides the form field of the same name, so the field is reached only as
		' Me.file_path.
		Dim file_path As String
		Dim attr As Integer
		Const ro As Integer = 1
		Const hid As Integer = 2
		Const sys As Integer = 4
		Const def As Integer = ro Or hid Or sys
		Const dir As Integer = 16

		If Len(path) <= 0 Then
			path = Me.file_path
		End If

		' Everything before the last separator of the path, or of file_path when path is empty,
		' becomes the dialog's starting folder; without a separator it is empty.
		file_path = path.Substring(0, Math.Max(path.LastIndexOf(System.IO.Path.DirectorySeparatorChar), 0))
		' setup
		file_dlg.ValidateNames = True
		' The attribute checks below replace the dialog's own overwrite prompt.
		file_dlg.OverwritePrompt = False
		file_dlg.RestoreDirectory = True
		file_dlg.InitialDirectory = file_path
		file_dlg.Filter = Me.dlg_open.Filter
		file_dlg.FileName = Me.ctl_busid.Text + ".gsxcfg"
		' Clearing this lets the "already exists" prompt below be reached.
		no_override = False
		' Cancelling returns the default False, so callers treat it as a save that did not happen.
		If Windows.Forms.DialogResult.OK <> file_dlg.ShowDialog Then
			Exit Function
		End If
		path = file_dlg.FileName
		If Len(path) <= 0 Then
			Exit Function
		End If
		' User agreed to save, check for overwrite problems
		msg = ""
		msg_style = vbYesNoCancel
		' 7 keeps the low three bits of the button style, which hold both vbYesNoCancel (3) and
		' vbOKCancel (1) unchanged.
		msg_mask = 7
		attr = 0
		Try
			' A missing file leaves attr at 0, meaning no conflict. Any other error ends the
			' function and returns False. Mono answers 0 for a plain file, so the Archive bit
			' that Windows gives it marks that the file exists.
			attr = GetAttr(path) Or vbArchive
		Catch exp As System.IO.FileNotFoundException
			attr = 0
		Catch exp As Exception
			Exit Function
		End Try
		' Read-only is checked first, then system, directory and plain existence, and the first
		' match picks the message. For the read-only and directory cases, pressing OK matches no
		' Case below, so the result stays False and nothing is written.
		If (attr And ro) <> 0 Then
			msg = "That file is read-only.  Please choose a different file."
			msg_style = vbOKCancel
		ElseIf (attr And sys) <> 0 Then
			msg = "That is a system file.  Do you really want to overwrite it?"
		ElseIf (attr And dir) <> 0 Then
			msg = "That file is a directory.  Please choose a different file."
			msg_style = vbOKCancel
		ElseIf attr <> 0 And Not no_override Then
			msg = "That file already exists.  Do you want to overwrite it?"
		End If
		If Len(msg) > 0 Then
			Select Case MsgBox(msg, msg_style And msg_mask, "Save Configuration")
				Case vbYes
					' they agreed to the override
					file_save_as = config_save(path)
				Case vbNo
					file_save_as = False
				Case vbCancel
					file_save_as = False
			End Select
		Else
			file_save_as = config_save(path)
		End If
		' On failure the previous path and dirty state stay as they were.
		If Not file_save_as Then
			Exit Function
		End If
		' The saved path becomes the current file and the dirty flag is cleared.
		path_set(path)

		m_viewer.config_load_dir("")

	End Function

	''' <summary>
	''' Returns True without writing when nothing changed.
	''' </summary>
	Private Function file_save() As Boolean
		Dim busid As String

		If Not file_is_dirty Then
			Return True
		End If

		' The bus ID comes from the file name up to its first dot, so "C:\cfg\bus12.gsxcfg" gives
		' "bus12". A name without a dot is the bus ID whole.
		busid = file_path.Substring(file_path.LastIndexOf("\") + 1)
		If busid.IndexOf(".") >= 0 Then busid = busid.Substring(0, busid.IndexOf("."))

		' Both branches show the save dialog. When the bus ID no longer matches the file name,
		' passing an empty path starts the dialog in the current file's folder but suggests the
		' new bus ID as the name.
		If busid <> Me.ctl_busid.Text Then
			' bus ids have been changed, ask where to save it
			Return file_save_as("")
		Else
			Return file_save_as(Me.file_path)
		End If

	End Function

	''' <summary>
	''' Returns True when the configuration is clean or the save succeeded, and False otherwise.
	''' </summary>
	Private Function file_close() As Boolean
		Dim ok As Boolean = True

		If file_is_dirty Then
			ok = file_save()
		End If
		If Not ok Then
			Exit Function
		End If
		Return ok

	End Function

	''' <summary>
	''' With unsaved changes, Yes must save successfully, No discards the changes and Cancel stops
	''' the open. Cancelling the open dialog also returns False.
	''' </summary>
	Private Function file_open() As Boolean
		Dim path As String
		Dim result As Integer

		If file_is_dirty Then
			result = MsgBox("Do you want to save your changes before opening a new file?", vbYesNoCancel, "Save Configuration")
			Select Case result
				Case vbYes
					file_open = file_save()
				Case vbNo
					file_open = True
				Case vbCancel
					file_open = False
			End Select
			If Not file_open Then
				Exit Function
			End If
		End If

		If Windows.Forms.DialogResult.OK <> Me.dlg_open.ShowDialog Then
			Exit Function
		End If

		path = dlg_open.FileName
		If Len(path) <= 0 Then
			Exit Function
		End If
		' A failed load leaves the old path and title in place.
		file_open = config_load(path)
		If Not file_open Then
			Exit Function
		End If
		path_set(path)

	End Function

#Region "Event Handlers"
	Private Sub Form_Load()
		' This must run before any save, because file_save_as copies this filter.
		dlg_open.Filter = "Configuration Files (*.gsxcfg)|*.gsxcfg|All Files (*.*)|*.*"
		config_load_default()
		' An empty path gives the plain "Configuration" title and a clean state.
		path_set("")
	End Sub

	''' <summary>
	''' Setting e.Cancel keeps the window open.
	''' </summary>
	Private Sub Form_Unload(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
		Dim result As Integer

		If file_is_dirty Then
			result = MsgBox("You have changed this configuration" + vbNewLine + "Do you want to save your changes?", vbYesNoCancel, "Save Configuration")
			Select Case result
				Case vbYes
					' The window stays open when the save does not happen.
					e.Cancel = Not file_save()
				Case vbNo
					' carry on and kill the window
					e.Cancel = False
				Case vbCancel
					e.Cancel = True
			End Select
		End If
	End Sub
#End Region

#Region "Config Handling"

	''' <summary>
	''' The defaults are built as one in-memory document and loaded into m_dom. m_dom is also the
	''' document that config_save writes, so a configuration saved without opening a file is written
	''' from this one. The function returns False if parsing or the transfer fails.
	''' </summary>
	Public Function config_load_default() As Boolean
		Dim xml As String

		xml = ""
		xml = xml & "<?xml version=""1.0""?>"
		xml = xml & "<zalreto_config>"
		xml = xml & "  <busid>Anonymous</busid>"
		xml = xml & "  <pulses_per_mile>64000</pulses_per_mile>"
		xml = xml & "  <camera_max>4</camera_max>"
		xml = xml & "  <metric>0</metric>"
		xml = xml & "  <record_fps>30</record_fps>"
		xml = xml & "  <pulses_per_mile>64000</pulses_per_mile>"
		xml = xml & "  <shutdown_delay>60</shutdown_delay>"
		xml = xml & "  <startup_delay>0</startup_delay>"
		xml = xml & "  <camera_gray>1</camera_gray>"
		xml = xml & "  <record_quality>3</record_quality>"
		xml = xml & "  <record_motion_delay>0</record_motion_delay>"
		xml = xml & "  <timezones idx=""0"">Canada/Pacific</timezones>"
		xml = xml & "  <timezones idx=""1"">Canada/Mountain</timezones>"
		xml = xml & "  <timezones idx=""2"">Canada/Eastern</timezones>"
		xml = xml & "  <timezones idx=""3"">Canada/Newfoundland</timezones>"
		xml = xml & "  <camera_dwell>0</camera_dwell>"
		xml = xml & "  <timezone>US/Pacific</timezone>"
		xml = xml & "  <sensor idx=""0"">"
		xml = xml & "    <pin>2</pin>"
		xml = xml & "    <fixed>0</fixed>"
		xml = xml & "    <name>1EX</name>"
		xml = xml & "    <polarity>1</polarity>"
		xml = xml & "    <bpin>4</bpin>"
		xml = xml & "  </sensor>"
		xml = xml & "  <sensor idx=""1"">"
		xml = xml & "    <pin>3</pin>"
		xml = xml & "    <fixed>0</fixed>"
		xml = xml & "    <name>ALM</name>"
		xml = xml & "    <polarity>1</polarity>"
		xml = xml & "    <bpin>5</bpin>"
		xml = xml & "  </sensor>"
		xml = xml & "  <sensor idx=""2"">"
		xml = xml & "    <pin>4</pin>"
		xml = xml & "    <fixed>1</fixed>"
		xml = xml & "    <name>IGN</name>"
		xml = xml & "    <polarity>1</polarity>"
		xml = xml & "    <bpin>6</bpin>"
		xml = xml & "  </sensor>"
		xml = xml & "  <sensor idx=""3"">"
		xml = xml & "    <pin>5</pin>"
		xml = xml & "    <fixed>0</fixed>"
		xml = xml & "    <name>STP</name>"
		xml = xml & "    <polarity>1</polarity>"
		xml = xml & "    <bpin>7</bpin>"
		xml = xml & "  </sensor>"
		xml = xml & "  <sensor idx=""4"">"
		xml = xml & "    <pin>6</pin>"
		xml = xml & "    <fixed>0</fixed>"
		xml = xml & "    <name>BRK</name>"
		xml = xml & "    <polarity>1</polarity>"
		xml = xml & "    <bpin>8</bpin>"
		xml = xml & "  </sensor>"
		xml = xml & "  <sensor idx=""5"">"
		xml = xml & "    <pin>7</pin>"
		xml = xml & "    <fixed>0</fixed>"
		xml = xml & "    <name>WRN</name>"
		xml = xml & "    <polarity>1</polarity>"
		xml = xml & "    <bpin>9</bpin>"
		xml = xml & "  </sensor>"
		xml = xml & "  <sensor idx=""6"">"
		xml = xml & "    <pin>8</pin>"
		xml = xml & "    <fixed>0</fixed>"
		xml = xml & "    <name>2EX</name>"
		xml = xml & "    <polarity>1</polarity>"
		xml = xml & "    <bpin>20</bpin>"
		xml = xml & "  </sensor>"
		xml = xml & "  <sensor idx=""7"">"
		xml = xml & "    <pin>9</pin>"
		xml = xml & "    <fixed>0</fixed>"
		xml = xml & "    <name>3EX</name>"
		xml = xml & "    <polarity>1</polarity>"
		xml = xml & "    <bpin>21</bpin>"
		xml = xml & "  </sensor>"
		xml = xml & "  <sensor idx=""8"">"
		xml = xml & "    <pin>16</pin>"
		xml = xml & "    <fixed>0</fixed>"
		xml = xml & "    <name>R-O</name>"
		xml = xml & "    <polarity>1</polarity>"
		xml = xml & "    <bpin>24</bpin>"
		xml = xml & "  </sensor>"
		xml = xml & "  <sensor idx=""9"">"
		xml = xml & "    <pin>17</pin>"
		xml = xml & "    <fixed>0</fixed>"
		xml = xml & "    <name>A-O</name>"
		xml = xml & "    <polarity>1</polarity>"
		xml = xml & "    <bpin>25</bpin>"
		xml = xml & "  </sensor>"
		xml = xml & "  <line_in>75</line_in>"
		xml = xml & "  <line_out>75</line_out>"
		xml = xml & "  <dhcp_refresh>0</dhcp_refresh>"
		xml = xml & "</zalreto_config>"

		Try
			m_dom.LoadXml(xml)
			config_load_default = config_load_xml(True, m_dom, m_dom.SelectSingleNode("zalreto_config"))
		Catch ex As Exception
			MsgBox("Error: could not load default configuration")
		End Try

	End Function

	Public Function config_load(ByVal path As String) As Boolean

		Try
			' With no resolver, Load does not fetch external resources such as DTDs named in the
			' file.
			m_dom.XmlResolver = Nothing
			m_dom.Load(path)
			config_load = config_load_xml(True, m_dom, m_dom.SelectSingleNode("zalreto_config"))
			path_set(path)
		Catch ex As Exception
			' The function then returns False, and callers keep their previous path.
			MsgBox("Error: could not load " + path)
		End Try

	End Function

	''' <summary>
	''' The form's values go into m_dom first, and the file is written only if that step succeeds.
	''' </summary>
	Public Function config_save(ByVal path As String) As Boolean
		config_save = config_load_xml(False, m_dom, m_dom.SelectSingleNode("zalreto_config"))
		If Not config_save Then
			Exit Function
		End If

		m_dom.Save(path)
		path_set(path)

	End Function
#End Region

#Region "List Hacking"
	''' <summary>
	''' list_add(c, 0, 5, 15) adds items labelled "0", "5", "10" and "15", each holding its number.
	''' When first is past last and the step is positive, nothing is added.
	''' </summary>
	Public Sub list_add(ByVal c As ComboBox, ByVal first As Integer, ByVal inc As Integer, ByVal last As Integer)
		Dim i As Integer
		For i = first To last Step inc
			c.Items.Add(New LabelValue(CStr(i), i))
		Next
	End Sub

	''' <summary>
	''' Clearing first means refilling the same box never leaves duplicate items.
	''' </summary>
	Public Sub list_fill(ByVal c As ComboBox, ByVal first As Integer, ByVal inc As Integer, ByVal last As Integer)
		c.Items.Clear()
		list_add(c, first, inc, last)
	End Sub
#End Region

End Class
