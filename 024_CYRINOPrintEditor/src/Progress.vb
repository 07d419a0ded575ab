''' <summary>
''' Reports the progress of long operations through the main form, in two independent ways.
''' ProgressStart, ProgressUpdate and ProgressEnd hand a title and message to the shared
''' ProgressManager and mirror the message in the status panel. StartProcess, StepProgress and
''' EndProgress drive the form's progress bar, wait cursors and status image, sharing MyRender and
''' MyImg, so StartProcess must run before the other two. UpdateStatus and the export pair set
''' status text and pump pending window messages so the text shows during work on the UI thread.
''' </summary>
Module Progress
	Dim progManager As New Controls.ProgressManager
	Private MyTitle As String
	Private TotalSteps As Integer
	Private MyImg As System.Drawing.Image
	Private CurrentProgress As Integer

	Enum Rendertypes
		Progress
		Inf
	End Enum

	Private MyRender As Rendertypes

	Enum RenderIcons
		None
		Open
		Save
		Copy
		Paste
		Print
		Refresh
		Export
		Working
	End Enum

	Public Sub ProgressStart(ByVal Title As String, ByVal Message As String)
		progManager.StartProgress(fMain, Title, Message, 0, False, False, True)
		fMain.Panel1(Message)
		Exit Sub
	End Sub

	Public Sub ProgressUpdate(ByVal Message As String)
		progManager.UpdateMessage(Message, 0)
		fMain.Panel1(Message)
	End Sub
	Public Sub ProgressUpdate(ByVal Message As String, ByVal thisStep As Integer)
		progManager.UpdateMessage(Message, 0)
		fMain.Panel1(Message)
	End Sub
	Public Sub ProgressEnd()

		progManager.EndProgress()
		fMain.Panel1("")

	End Sub
	Public Sub StartProcess(ByVal Title As String, ByVal Steps As Integer, ByVal Icon As RenderIcons)

		CurrentProgress = 0
		TotalSteps = Steps
		MyTitle = Title
		' False converts to 0, so any nonzero Steps gives Rendertypes.Progress; with Steps 0 the
		' bar setup below is skipped by its Steps > 0 test.
		MyRender = CType(Steps = 0, Rendertypes)
		' Copy and Paste share the clipboard image; with None, MyImg keeps whatever an earlier
		' call set.
		If Icon <> RenderIcons.None Then
			If Icon = RenderIcons.Open Then
				MyImg = My.Resources.OpenFile
			ElseIf Icon = RenderIcons.Save Then
				MyImg = My.Resources.Save
			ElseIf Icon = RenderIcons.Print Then
				MyImg = My.Resources.Printer
			ElseIf Icon = RenderIcons.Refresh Then
				MyImg = My.Resources.Refresh
			ElseIf Icon = RenderIcons.Export Then
				MyImg = My.Resources.Export
			ElseIf Icon = RenderIcons.Working Then
				MyImg = My.Resources.Gear
			ElseIf Icon = RenderIcons.Copy Or Icon = RenderIcons.Paste Then
				MyImg = My.Resources.clipboard
			End If
		End If
		'add an image
		fMain.sPanel1.Image = MyImg
		'start
		fMain.Panel1(Title)
		fMain.Cursor = Cursors.WaitCursor
		fMain.PageForm.Cursor = Cursors.WaitCursor
		If Steps > 0 AndAlso MyRender = Rendertypes.Progress Then
			fMain.ProgressBar1.Value = 0
			fMain.ProgressBar1.Step = 1
			fMain.ProgressBar1.Maximum = Steps
			fMain.ProgressBar1.Visible = True
		End If
		fMain.status.RecalcLayout()
	End Sub

	Public Sub EndProgress()
		Try
			fMain.Cursor = Cursors.Default
			fMain.PageForm.Cursor = Cursors.Default
			' The bar is hidden only when the last StartProcess set Progress mode.
			If MyRender = Rendertypes.Progress Then fMain.ProgressBar1.Visible = False
			fMain.sPanel1.Image = Nothing
			fMain.Panel1("")
			' Teardown errors from the form are swallowed, so ending never throws.
			fMain.PageForm.LoadingCircle1.Active = False
		Catch ex As Exception

		End Try
	End Sub

	Public Sub StepProgress()
		fMain.ProgressBar1.PerformStep()
	End Sub
	Public Sub UpdateStatus(ByVal StatusText As String)
		fMain.Panel1(StatusText)
		System.Windows.Forms.Application.DoEvents()
	End Sub

	Public Sub ExportProgressStart(ByVal Title As String, ByVal Message As String)
		MyTitle = Title
		ExportProgressUpdate(Message)

	End Sub


	Public Sub ExportProgressUpdate(ByVal Message As String)
		fMain.Panel1(Message)
		fMain.lblExportStatus.Text = Message
		System.Windows.Forms.Application.DoEvents()

	End Sub


End Module
