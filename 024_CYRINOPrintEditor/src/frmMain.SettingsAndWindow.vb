' Loads project and display settings from Settings.xml in the project directory into ProjectProps
' and, on a full load, restores the window bounds and creates the working folders. It also paints
' the status bars and ribbon bars in flat gray colors, moves the form back onto a screen when it
' is lost, reacts to display resolution changes in the window procedure and reads the screen DPI.
' Window bounds saved in Settings.Items win over those in the XML whenever FormWidth is nonzero.
' Option Compare Text makes the string equality tests below case-insensitive.
Option Compare Text

Imports System.Drawing.Printing
Imports System.IO
Imports System.Security.Cryptography
Imports System.Xml
Imports ICSharpCode.SharpZipLib.Zip
Imports CYRINO.GraphicObjects
Imports System.ComponentModel
Imports DevComponents.DotNetBar
Imports CYRINO.DocObjects
Imports DevComponents.DotNetBar.Ribbon
Imports System.Drawing.Drawing2D

Partial Public Class frmMain
    Inherits DevComponents.DotNetBar.Office2007RibbonForm

#Region "Management Public Routies and Variables"
    ''' <summary>
    ''' With JustRefresh True only ProjectProps and AppName are reloaded; with False the window
    ''' bounds and state are restored and the folders are created as well. A missing file or any
    ''' error reaching the outer Catch reports through ErrorHandle and returns early, so
    ''' UpdateCaption then does not run.
    ''' </summary>
    Public Sub OpenSettingsXML(JustRefresh As Boolean)
        ' ProjectDirectory is joined with no separator, so it must already end with one.
        Dim SettingsXMLPath As String = fMain.ProjectDirectory & "Settings.xml"
        If Not File.Exists(SettingsXMLPath) Then
            ErrorHandle("Cannot load Visual settings file.", Nothing, "File not found: " & SettingsXMLPath, "", False, True)
            Return
        End If

        Try
            Dim xmlDoc As New XmlDocument, FromXML As New Utility.FromXMLUtility, DesignerNode As XmlNode
            xmlDoc.Load(SettingsXMLPath)
            DesignerNode = xmlDoc.SelectSingleNode("/settings")

            Dim pth As String = FromXML.GetElementValue("filename", DesignerNode)

            Try
                ' apptitle is optional; if reading it fails, AppName keeps its previous value.
                AppName = FromXML.GetElementValue("apptitle", DesignerNode)
            Catch ex As Exception
            End Try
            With ProjectProps  'everything from project panel
                ' These reads have no Try of their own, so an exception from any of them goes to
                ' the outer Catch and stops the whole load.
                .Title = FromXML.GetElementValue("title", DesignerNode)
                .Description = FromXML.GetElementValue("description", DesignerNode)
                .DrawingNumber = FromXML.GetElementValue("number", DesignerNode)
                .CompanyName = FromXML.GetElementValue("company", DesignerNode)
                .Designer = FromXML.GetElementValue("designer", DesignerNode)
                .Comments = FromXML.GetElementValue("comments", DesignerNode)
                .Date = FromXML.GetElementValue("date", DesignerNode)
                Try
                    ' A missing or non-numeric uom makes CInt throw, and the unit falls back to
                    ' English.
                    .UnitOfMesaure = CInt(FromXML.GetElementValue("uom", DesignerNode))
                Catch ex As Exception
                    .UnitOfMesaure = ProjectProperties.UOMs.English
                End Try
                .FileName = FromXML.GetElementValue("filename", DesignerNode)
                Try
                    ' The three flags share one Try, so a failure on one skips the rest, which
                    ' keep their earlier values; any text other than "true" gives False.
                    .DefShowLumLabels = (FromXML.GetElementValue("luminairelabels", DesignerNode).ToLower = "true")
                    .DefShowTemplates = (FromXML.GetElementValue("showtemplates", DesignerNode).ToLower = "true")
                    .DefShowLumLabelsAtAimPoint = (FromXML.GetElementValue("labelsataimpoints", DesignerNode).ToLower = "true")
                Catch ex As Exception
                End Try
                Try
                    ' If an attribute is absent, Attributes returns Nothing and InnerText throws;
                    ' the Catch then leaves that flag and any later ones unchanged.
                    Dim zoneoutlines As XmlNode = FromXML.GetNodeFromName("zoneoutlines", DesignerNode, -1)
                    .DefShowCalcOutlines = (zoneoutlines.Attributes("calczone").InnerText.ToLower = "true")
                    .DefShowStatOutlines = (zoneoutlines.Attributes("statzone").InnerText.ToLower = "true")
                    .DefShowMaskOutlines = (zoneoutlines.Attributes("maskzone").InnerText.ToLower = "true")
                Catch ex As Exception
                End Try
            End With
            If Not JustRefresh Then 'have some toolstrip updates
                Dim scheme As String = ""
                Try
                    scheme = FromXML.GetElementValue("colorscheme", DesignerNode)
                Catch ex As Exception
                End Try
                Dim WindowState As FormWindowState
                ' A FormWidth of 0 means Settings.Items holds no saved bounds, so the XML values
                ' are used; for example, FormWidth 1200 takes the Settings branch.
                If Settings.Items.FormWidth = 0 Then
                    ' A bad number here is not caught locally, so it ends the load before the
                    ' folders are created.
                    WindowState = CInt(FromXML.GetElementValue("windowstate", DesignerNode))
                    ' A saved minimized state is turned into maximized so the form does not start
                    ' hidden.
                    If WindowState = FormWindowState.Minimized Then WindowState = FormWindowState.Maximized
                    Me.Left = CInt(FromXML.GetElementValue("windowleft", DesignerNode))
                    Me.Top = CInt(FromXML.GetElementValue("windowtop", DesignerNode))
                    Me.Width = CInt(FromXML.GetElementValue("windowwidth", DesignerNode))
                    Me.Height = CInt(FromXML.GetElementValue("windowheight", DesignerNode))
                Else
                    WindowState = Settings.Items.WindowState
                    Me.Left = Settings.Items.FormLeft
                    Me.Top = Settings.Items.FormTop
                    Me.Width = Settings.Items.FormWidth
                    Me.Height = Settings.Items.FormHeight
                End If
                ' Bounds are set before the state, so they become the restore bounds once the form
                ' is maximized; a minimized state from Settings.Items leaves the current state as
                ' it is.
                If WindowState <> FormWindowState.Minimized Then MyBase.WindowState = WindowState

                '  if any of the needed directories are missing create them
                Try
                    ' The folders are created only on a full load, and failures here are ignored
                    ' so they cannot stop settings loading.
                    If Not Directory.Exists(fMain.ProjectDirectory & "resource") Then
                        Directory.CreateDirectory(fMain.ProjectDirectory & "resource")
                    End If
                    If Not Directory.Exists(fMain.ProjectDirectory & "views") Then
                        Directory.CreateDirectory(fMain.ProjectDirectory & "views")
                    End If
                    If Not Directory.Exists(fMain.ProjectDirectory & "import") Then
                        Directory.CreateDirectory(fMain.ProjectDirectory & "import")
                    End If
                Catch ex As Exception
                End Try
            End If
        Catch ex As Exception
            ErrorHandle("Cannot load Visual settings file.", ex, "", "", False, True)
            Return
        End Try
        ' Runs only after a successful load.
        fMain.UpdateCaption()
    End Sub

    Public ReadOnly Property isDebugMode() As Boolean
        Get
            Return m_DebugMode
        End Get
    End Property

#End Region

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Win32 message sent to top-level windows when the display resolution changes.
    ''' </summary>
    Private Const WM_DISPLAYCHANGE As Integer = &H7E


    ''' <summary>
    ''' Each status bar gets its own renderer and color table, so changing one table does not affect
    ''' the other bar. The two differ only in StatusBarTopBorderLight: status2 uses the border gray,
    ''' while status uses the background gray.
    ''' </summary>
    Private Sub CreateGrayTheme()

        Dim myBackColor As System.Drawing.Color = Color.FromArgb(226, 226, 229)
        Dim myTickBorderColor As System.Drawing.Color = Color.FromArgb(202, 202, 202)

        Me.status.RenderMode = eRenderMode.Custom
        Me.status2.RenderMode = eRenderMode.Custom

        ' Create a renderer with a color table with the custom colors 
        Dim renderer As New Rendering.Office2007Renderer()
        Dim colorTable As New Rendering.Office2010ColorTable(Rendering.eOffice2010ColorScheme.Silver)
        renderer.ColorTable = colorTable
        renderer.ColorTable.Bar.ToolbarTopBackground.Start = myBackColor
        renderer.ColorTable.Bar.ToolbarTopBackground.End = myBackColor
        renderer.ColorTable.Bar.ToolbarBottomBackground.Start = myBackColor
        renderer.ColorTable.Bar.ToolbarBottomBackground.End = myBackColor
        renderer.ColorTable.Bar.StatusBarTopBorder = myTickBorderColor
        renderer.ColorTable.Bar.StatusBarTopBorderLight = myTickBorderColor

        ' Apply the new color table to the Bar 
        Me.status2.Renderer = renderer

        Dim renderer2 As New Rendering.Office2007Renderer()
        Dim colorTable2 As New Rendering.Office2010ColorTable(Rendering.eOffice2010ColorScheme.Silver)
        renderer2.ColorTable = colorTable2
        renderer2.ColorTable.Bar.StatusBarTopBorder = myTickBorderColor
        renderer2.ColorTable.Bar.StatusBarTopBorderLight = myBackColor
        renderer2.ColorTable.Bar.ToolbarTopBackground.Start = myBackColor
        renderer2.ColorTable.Bar.ToolbarTopBackground.End = myBackColor
        renderer2.ColorTable.Bar.ToolbarBottomBackground.Start = myBackColor
        renderer2.ColorTable.Bar.ToolbarBottomBackground.End = myBackColor

        Me.status.Renderer = renderer2

        With Me.pagesList
            .FadeEffect = True
            .Style = eDotNetBarStyle.StyleManagerControlled
        End With

        Me.galViews2.BackgroundStyle.BackColor = Color.White
        Me.galViews2.BackgroundStyle.BackColor2 = Color.White
        Me.galViews.BackgroundStyle.BackColor = Color.White
        Me.galViews.BackgroundStyle.BackColor2 = Color.White

        ' Re-lays out the bottom dock site so the docked bars pick up the new renderers.
        Me.DotNetBarManager1.BottomDockSite.RecalcLayout()

    End Sub

    ''' <summary>
    ''' Using one color for the light border, the back color and both ends of the gradient gives a
    ''' flat bar. A slightly lighter gray shows on mouse over, and the title stays centered and gray
    ''' in both states.
    ''' </summary>
    Private Sub StyleRibbon(ByVal rb As RibbonBar)

        Dim rbColor As Color = Color.FromArgb(221, 221, 221)
        Dim rbTabColor As Color = Color.FromArgb(228, 228, 228)

        With rb
            .BackgroundStyle.BorderColorLight = rbColor
            .BackgroundMouseOverStyle.BorderColorLight = rbColor
            .BackColor = rbColor
            .BackgroundStyle.BackColor = rbColor
            .BackgroundStyle.BackColor2 = rbColor
            .TitleStyle.TextAlignment = eStyleTextAlignment.Center
            .BackgroundMouseOverStyle.BackColor = rbTabColor
            .BackgroundMouseOverStyle.BackColor2 = rbTabColor
            .TitleStyleMouseOver.TextAlignment = eStyleTextAlignment.Center
            .TitleStyle.TextColor = Color.FromArgb(102, 109, 124) 'same as above - gray
            .TitleStyleMouseOver.TextColor = Color.FromArgb(102, 109, 124) 'same as above gray
        End With

    End Sub

    Private Sub Bar_AutoHideDisplay(sender As Object, e As AutoHideDisplayEventArgs) Handles Bar.AutoHideDisplay
        Dim isAutoHide As Boolean = CType(sender, DevComponents.DotNetBar.Bar).AutoHide
    End Sub

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        ' Any exception, including one from the base handler, is logged so nothing escapes the
        ' window procedure. No dialog is shown here, as it would run more messages through it.
        Try
            Powers.CheckModal(Me)
            Select Case m.Msg
                ' The form is set to Normal and sized to 90% of the primary screen at its top-left
                ' corner; for example, 1920x1080 gives 1728x972.
                Case WM_DISPLAYCHANGE 'resolution changed.
                    Me.WindowState = FormWindowState.Normal
                    Dim screen As Screen = Screen.PrimaryScreen
                    Me.Left = screen.Bounds.Left
                    Me.Top = screen.Bounds.Top
                    Me.Width = screen.Bounds.Width * 0.9
                    Me.Height = screen.Bounds.Height * 0.9
            End Select
            ' The base handler runs for every message, after any resize, so default processing
            ' still happens.
            Call MyBase.WndProc(m)
        Catch ex As Exception
            If Logging IsNot Nothing Then Logging.LogError("Error while processing a window message. " & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Acts only in the Normal state. When the form's top-left corner lies on no screen, the form
    ''' is moved to the primary working area and then maximized there. It acts on fMain, not on Me.
    ''' </summary>
    Private Sub TestAndMoveToNextMonitor()
        If fMain.WindowState = FormWindowState.Normal Then
            If Not isOnScreen(fMain) Then
                fMain.WindowState = FormWindowState.Normal
                fMain.Location = New Point(Screen.PrimaryScreen.WorkingArea.Left, Screen.PrimaryScreen.WorkingArea.Top)
                fMain.WindowState = FormWindowState.Maximized
            End If
        End If
    End Sub
    Private Function isOnScreen(form As Form) As Boolean
        Dim screens() As Screen = Screen.AllScreens
        Dim formCorner As Point = New Point(form.Left, form.Top)
        For Each screen As Screen In screens
            ' The rectangle is shifted 10 pixels up and left but keeps its size. A corner slightly
            ' off the left or top edge still counts as on-screen, while the right and bottom edges
            ' lose 10 pixels. For a working area of 0,0,1920,1040, a corner at (-5,-5) is inside
            ' and one at (1915,0) is not.
            Dim screenRectangle As Rectangle = New Rectangle(screen.WorkingArea.Left - 10, screen.WorkingArea.Top - 10, screen.WorkingArea.Width, screen.WorkingArea.Height)
            If screenRectangle.Contains(formCorner) Then Return True
        Next

        Return False
    End Function

    ''' <summary>
    ''' Returns the form's horizontal DPI, or 96 if graphics creation fails. The Single DpiX is
    ''' rounded when stored in the Integer.
    ''' </summary>
    Public Function GetWindowsDPI() As Integer
        'https://social.msdn.microsoft.com/Forums/en-US/e4ca2202-26f8-4131-9863-55757d13c1d2/how-to-check-screen-resolution-in-vbnet?forum=Vsexpressvb
        Dim DPI As Integer = 96
        Try
            Dim g As Graphics = Me.CreateGraphics()
            DPI = g.DpiX
            g.Dispose()
        Catch ex As Exception
        End Try
        Return DPI
    End Function


    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The base Dispose sits in Finally so it runs even if disposing the components throws.
        Try
            If disposing Then
                If Not components Is Nothing Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer

#End Region


End Class
