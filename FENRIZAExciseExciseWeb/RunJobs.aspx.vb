' Lists the batch job definitions as buttons that employees can click to run a job, and shows
' progress and a log for the run. Page_Load loads the user's role membership groups first, then
' rebuilds the job list on every request. ListJobs uses those groups to decide which buttons work.
' A click runs RunJob, which hands AddLogLine and SetPercentDone to the batch log as callbacks.
' Those callbacks update the shared RadProgressContext and collect log lines in _SBResults, which
' are shown in litResults2 when the run ends.
Option Compare Text
Imports FENRIZA.Excise.Remoting
Imports FENRIZALib.StringUtils
Imports FENRIZALib.Utils
Imports FENRIZALib.Conversion

Partial Public Class RunJobs
	Inherits ExcisePage

	Private _JobID As Integer = 0
	Private _JobName As String = "Test"
	''' <summary>
	''' Comma-separated group text from the user's role. Left empty, every listed job button is
	''' enabled.
	''' </summary>
	Private _CurrentUserMembershipGroups As String = String.Empty

	''' <summary>
	''' Collects timestamped HTML log lines during a run. It is written to litResults2 once the run
	''' ends.
	''' </summary>
	Private _SBResults As New Text.StringBuilder

	Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
		If Not IsEmployee() Then
			Response.Redirect(ExciseWebGlobal.ProperHomePage())
		Else

			If ExciseWebGlobal.CurrentUser().RoleID > 0 Then
				Dim pRole = New cRole(DataLayer.DataBase, Globals)
				pRole.Load(ExciseWebGlobal.CurrentUser().RoleID)
				If pRole.ID > 0 And pRole.MembershipGroup.Trim.Length > 0 Then
					' Only set when the role loads (ID > 0) and has a non-blank group list.
					_CurrentUserMembershipGroups = pRole.MembershipGroup
				End If
			End If


			If Not IsPostBack Then
				Dim loCon = Telerik.Web.UI.RadProgressContext.Current
				loCon!SecondaryTotal = "0"
				loCon!SecondaryValue = "0"
				loCon!SecondaryPercent = "0"
			End If
			' Called on postbacks too, because the dynamically created buttons must exist again
			' for their Click events to fire.
			ListJobs()
		End If
	End Sub

	Private Sub Page_PreRender(sender As Object, e As EventArgs) _
	Handles Me.PreRender
		ExciseMaster.ShowAdminUser = False
	End Sub

	Public Sub ListJobs()
		Dim loDataLayer = ExciseWebGlobal.GetDataLayer()

		Dim loJobs = New cBatchJobDefs(loDataLayer.DB, loDataLayer.Globals)
		loJobs.Load()
		loJobs.Sort("Name")

		Dim sb = New Text.StringBuilder
		For Each lrJob In loJobs

			sb.Length = 0
			' Support mode shows every job. Otherwise only jobs whose code rule is "autoletter"
			' (any letter case) are listed.
			If InSupportMode OrElse lrJob.CodeRule.ToLower = "autoletter" _
				Then

				sb.Append("<strong>" & lrJob.Name & "</strong>: " & lrJob.Description & " -- ")

				Dim lcAddBR As New Web.UI.LiteralControl
				lcAddBR.Text = sb.ToString
				phJobs.Controls.Add(lcAddBR)

				Dim loButton As New Web.UI.WebControls.Button
				loButton.Text = "Run Now"
				loButton.CssClass = "myButton"
				' The ToolTip carries the job ID, which RunButton_Click reads back to choose the
				' job.
				loButton.ToolTip = lrJob.ID.ToString

				If _CurrentUserMembershipGroups.Trim.Length > 0 Then
					Dim laJobGroups = lrJob.MembershipGroup.Split(","c)
					Dim lbDoYouHaveAccess = False
					For Each lcGroup In laJobGroups
						' This is a substring test, so a job group "Ad" matches a user group
						' "Admin". A blank job group list splits to one empty string, and
						' IndexOf("") returns 0, so access is granted.
						If _CurrentUserMembershipGroups.IndexOf(lcGroup.Trim) >= 0 Then
							lbDoYouHaveAccess = True
							Exit For
						End If
					Next
					If lbDoYouHaveAccess Then
						loButton.Enabled = True
						AddHandler loButton.Click, AddressOf RunButton_Click
					Else
						loButton.Enabled = False
					End If

				Else
					loButton.Enabled = True
					AddHandler loButton.Click, AddressOf RunButton_Click
				End If
				phJobs.Controls.Add(loButton)

				FENRIZA.Shared.Web.WebUtils.DisableButtonOnClick(loButton, "Please Wait...", "")

				sb.Length = 0
				sb.Append("<br />" & vbCrLf)
				sb.Append("Enabled: " & lrJob.Enabled.ToString & ", Scheduled on Months: " & GetScheduleTime(lrJob.Month) _
						  & ", Days of Month: " & GetScheduleTime(lrJob.DayOfMonth))
				sb.Append(", Days of Week: " & GetScheduleTime(lrJob.DayOfWeek))
				sb.Append(vbCrLf)
				sb.Append("<hr/>")
				sb.Append(vbCrLf)

				lcAddBR = New Web.UI.LiteralControl
				lcAddBR.Text = sb.ToString
				phJobs.Controls.Add(lcAddBR)

			End If

		Next

		If InSupportMode Then 'Add a delay test button for testing.

			Dim loButton As New Web.UI.WebControls.Button
			loButton.Text = "Delay Test"
			loButton.CssClass = "myButton"
			' A ToolTip of "0" sends RunJob down its timed test loop instead of loading a job.
			loButton.ToolTip = "0"

			AddHandler loButton.Click, AddressOf RunButton_Click
			phJobs.Controls.Add(loButton)

			FENRIZA.Shared.Web.WebUtils.DisableButtonOnClick(loButton, "Please Wait...", "")
		End If
	End Sub

	Public Function GetScheduleTime(ByVal psString As String) As String
		' "*" in a schedule field means every value, so it is shown as "All".
		If psString = "*" Then Return "All"
		Return psString
	End Function

	Private Sub AddLogLine(ByVal psLogLine As String)
		Dim loCon = Telerik.Web.UI.RadProgressContext.Current
		' The progress display shows only the first line. If there is no carriage return, or it is
		' at position 0, the whole text is used, capped at 250 characters. For example, "abc" &
		' vbCr & "def" shows "abc".
		Dim lnPos = psLogLine.IndexOf(vbCr)
		If lnPos <= 0 Then lnPos = psLogLine.Length
		If lnPos > 250 Then lnPos = 250
		loCon!CurrentOperationText = Left(psLogLine, lnPos).Trim
		_SBResults.Append(FENRIZALib.FENRIZATime.Now().ToString("HH:mm:ss MM/dd/yyyy") & ": " _
						  & psLogLine.Replace(vbCrLf, "<br />" & vbCrLf) & "<br />" & vbCrLf)

	End Sub

	Private Sub SetPercentDone(ByVal pnCurrentItem As Integer, ByVal pnTotalItems As Integer)
		Dim loCon = Telerik.Web.UI.RadProgressContext.Current
		loCon!PrimaryTotal = pnTotalItems.ToString()
		loCon!SecondaryTotal = pnTotalItems.ToString()
		loCon!PrimaryValue = pnCurrentItem.ToString()
		' For example, item 25 of 100 gives "25.0".
		loCon!PrimaryPercent = ((pnCurrentItem / pnTotalItems) * 100).ToString("0.0")
	End Sub

	Public Sub RunJob(ByVal piJobId As Integer)
		Dim nTotalItems = 100

		Dim loConText = Telerik.Web.UI.RadProgressContext.Current
		If piJobId > 0 Then

			Dim loDataLayer = ExciseWebGlobal.GetDataLayer()

			Dim loJob = New cBatchJobDef(loDataLayer.DB, loDataLayer.Globals)

			loJob.Load(piJobId)

			If loJob.ID > 0 Then
				AddLogLine("Running Job " & loJob.Name)

				Dim loBatchLog = New cBatchLog(loDataLayer.DB, loDataLayer.Globals)
				loBatchLog.ScheduledDate = loDataLayer.CurrentDate()
				loBatchLog.BatchJobDefID = loJob.ID
				loBatchLog.CodeRule = loJob.CodeRule
				loBatchLog.CommandText = loJob.CommandText
				_JobName = loJob.Name
				loBatchLog.Description = Left(loJob.Description, 50)

				' The callbacks are wired before Save and Conduct so that the job's own log lines
				' and progress reach this page's progress display.
				loBatchLog.ExtAddLogLine = AddressOf AddLogLine
				loBatchLog.ExtSetPercentDone = AddressOf SetPercentDone
				loBatchLog.Save()

				loBatchLog.Conduct()
				loBatchLog.Finished(False)

				AddLogLine("Finished Running " & loJob.Name)

			Else
				_SBResults.Append("Job ID# " & piJobId & " is invalid.")
			End If

			litResults2.Text = _SBResults.ToString
			pnlResults.Visible = True
		Else
			' Test path: 100 steps of 50 ms each (about 5 seconds), reporting progress on every
			' step.
			For ix = 0 To nTotalItems - 1
				SetPercentDone(ix, nTotalItems)
				AddLogLine(
					"test job is being processed..." & ix.ToString & " The 'HOLDEM 'Cancel button was clicked or the browser was closed, so stop processing 'Cancel button was clicked or the browser was closed, so stop processing")

				'If the user clicks cancel or cloeses the browser, stop the current processing
				If Response.IsClientConnected = False Then
					Exit For
				End If

				System.Threading.Thread.Sleep(50)
			Next

			litResults2.Text = "Test Job Complete"
			pnlResults.Visible = True

		End If
	End Sub
	Private Sub RunButton_Click(sender As Object, e As EventArgs)
		Dim lrButton As Web.UI.WebControls.Button = CType(sender, Web.UI.WebControls.Button)

		' CIntFromObj turns the ToolTip back into the job ID. The "Delay Test" button yields 0.
		RunJob(CIntFromObj(lrButton.ToolTip))

	End Sub


End Class
