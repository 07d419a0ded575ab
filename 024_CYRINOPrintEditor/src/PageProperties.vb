' Holds one page's setup: printer and paper names, page size, orientation, margins, copies and a
' unit of measure. UpDatePageSize pushes the size and margins onto a DesignSurface, and
' GetPageSetting copies the printer name, paper size and orientation into a System.Drawing
' PageSettings for printing. The UnitOfMesaure setter keeps distMult and distAbbrv in step with
' m_UnitOfMesaure, which GetDistanceFromPixels reads. Option Compare Text makes the string
' comparisons here case-insensitive, including the paper-name match in GetPageSetting.
Option Compare Text

Imports CYRINO.DesignSurface

Public Class PageProperties

    Public Enum PageOrients
        Portrait
        LandScape
    End Enum
    Public Enum PageSelectionSources
        PrinterPaper
        Custom
    End Enum
    Public Enum UOMs
        English
        Metric
    End Enum

    ''' <summary>
    ''' Unit label that the UnitOfMesaure setter keeps matched to the chosen unit; English uses a
    ''' double-quote character as the inch mark.
    ''' </summary>
    Public distAbbrv As String = """"
    ''' <summary>
    ''' Multiplier used by GetDistanceFromPixels in Metric mode: 1 for English, 25.4 for Metric.
    ''' </summary>
    Public distMult As Single = 1

    ''' <summary>
    ''' Floor applied by the four margin setters; any smaller or NaN value is replaced by it.
    ''' </summary>
    Dim minMargin As Single = 25

    ''' <summary>
    ''' English keeps the value and only rounds it to one decimal. Metric scales it by distMult and
    ''' rounds to a whole number.
    ''' </summary>
    Public Function GetDistanceFromPixels(dist As Single) As Single
        If Me.m_UnitOfMesaure = PageProperties.UOMs.English Then
            'Math.round added in 1.0.2.0 to correct 
            ' resolution issues added by English->metric->English distance conversions  
            Return Math.Round(dist, 1)
        Else
            ' Example: dist 1.25 gives 1.25 * 25.4 = 31.75, which CInt rounds to 32.
            Return CInt(dist * distMult)
        End If
    End Function

    ''' <summary>
    ''' Public field, so writing it directly skips the property setter and leaves distMult and
    ''' distAbbrv unchanged.
    ''' </summary>
    Public m_UnitOfMesaure As UOMs = UOMs.English

    ''' <summary>
    ''' The unit chosen is kept in m_UnitOfMesaure, which GetDistanceFromPixels reads.
    ''' </summary>
    Public Property UnitOfMesaure As UOMs
        Get
            Return m_UnitOfMesaure
        End Get
        Set(ByVal value As UOMs)
            m_UnitOfMesaure = value
            ' Each unit sets both the multiplier and the label so GetDistanceFromPixels and any
            ' display of distAbbrv agree.
            Select Case m_UnitOfMesaure
                Case PageProperties.UOMs.English
                    Me.distMult = 1
                    Me.distAbbrv = """"
                Case PageProperties.UOMs.Metric
                    ' 25.4 millimetres per inch.
                    Me.distMult = 25.4!
                    Me.distAbbrv = "mm"
                    distAbbrv = ""
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Defaults: paper taken from the printer's list, landscape orientation.
    ''' </summary>
    Dim _PageSelectionSource As PageProperties.PageSelectionSources = PageProperties.PageSelectionSources.PrinterPaper
    Dim _PageOrientation As PageProperties.PageOrients = PageProperties.PageOrients.LandScape
    ''' <summary>
    ''' MemberwiseClone makes a shallow copy; every field here is a number, enum, boolean or string,
    ''' so the copy does not share mutable state with the original.
    ''' </summary>
    Public Overridable Function Clone() As Object
        Return Me.MemberwiseClone()

    End Function
    ''' <summary>
    ''' Keeps the surface's X and Y and replaces its size. Portrait uses width by height; any other
    ''' orientation swaps them. Example: the 850 by 1100 defaults in landscape give a 1100 wide, 850
    ''' tall page. With 25 on every side, the margin rectangle is (25, 25, 1050, 800).
    ''' </summary>
    Public Function UpDatePageSize(ds As DesignSurface.DesignSurface) As Boolean
        Dim r As Rectangle
        If Me.PageOrientation = PageProperties.PageOrients.Portrait Then
            r = New Rectangle(ds.SurfaceBounds.X, ds.SurfaceBounds.Y, Me.PageWidth, Me.PageHeight)
        Else
            r = New Rectangle(ds.SurfaceBounds.X, ds.SurfaceBounds.Y, Me.PageHeight, Me.PageWidth)
        End If
        ds.SurfaceBounds = r
        ' The margin rectangle starts at the left and top margins, not offset by the surface's X
        ' and Y. Its size is the page size minus both opposing margins.
        ds.SurfaceMargins = New Rectangle(Me._MarginLeft, Me._MarginTop, r.Width - Me._MarginLeft - Me._MarginRight,
                                                      r.Height - Me._MarginTop - Me._MarginBottom)
        ' Both rectangles are assigned before ResizePage and Invalidate are called on the surface.
        ds.ResizePage()
        ds.Invalidate()

    End Function

    ''' <summary>
    ''' Only the top margin is raised to 25 here; the other margins are left as they are.
    ''' </summary>
    Public Sub CheckMargins()
        Dim defaultMargin = 25
        If Me.MarginTop < defaultMargin Then Me.MarginTop = defaultMargin
    End Sub


    Dim _PrinterName As String
    Public Property PrinterName As String
        Get
            Return _PrinterName
        End Get
        Set(value As String)
            _PrinterName = value

        End Set
    End Property

    '''<summary>Given the "classes" saved setting for Printer name, attempt to create "OutPageSettings" to print.
    ''' (This can be a main settings or "temp" settings since printing is outside of the designer)
    '''</summary>
    Public Function GetPageSetting(OrigPageSettings As System.Drawing.Printing.PageSettings) As System.Drawing.Printing.PageSettings

        ' PageSettings is a class, so this is the caller's object. It is changed in place and then
        ' returned.
        Dim OutPageSettings = OrigPageSettings
        'Assuming we can make a page settings from the name, fill in values
        OutPageSettings.PrinterSettings.PrinterName = Me.PrinterName

        ' A failure inside this block is reported through ErrorHandle, and the partly updated
        ' settings are still returned.
        Try

            For Each sz As Printing.PaperSize In OutPageSettings.PrinterSettings.PaperSizes
                ' The first paper whose name matches wins; if none match, the paper size already
                ' set is kept.
                If sz.PaperName = Me.PaperName Then
                    OutPageSettings.PaperSize = sz
                    Exit For
                End If
            Next

            ' Landscape is True only for the LandScape orientation.
            OutPageSettings.Landscape = Me.PageOrientation = PageProperties.PageOrients.LandScape

        Catch ex As Exception
            ErrorHandle("Cannot create PageSettings. " & ex.Message, ex, "", "", False, True)
        End Try

        Return OutPageSettings

    End Function

    ''' <summary>
    ''' Paper name matched against the printer's paper list in GetPageSetting.
    ''' </summary>
    Dim _Name As String = "Letter"
    Public Property PaperName As String
        Get
            Return _Name
        End Get
        Set(value As String)
            _Name = value
        End Set
    End Property

    ''' <summary>
    ''' Per the property descriptions, sizes are in hundredths of an inch, so the defaults are 8.5
    ''' by 11 inches.
    ''' </summary>
    Dim _w As Integer = 850
    Dim _h As Integer = 1100
    Dim _Kind As Short = 1
    Dim _Copies As Integer = 1
    Dim _Checked As Boolean = False
    Dim _IsCustomPaperSize As Boolean = False

    Public Property Checked As Boolean
        Get
            Return _Checked
        End Get
        Set(value As Boolean)
            _Checked = value
        End Set
    End Property

    Public Property IsCustomPaperSize As Boolean
        Get
            Return _IsCustomPaperSize
        End Get
        Set(value As Boolean)
            _IsCustomPaperSize = value
        End Set
    End Property

    Public Property Copies As Integer
        Get
            Return _Copies
        End Get
        Set(value As Integer)
            ' Zero or negative counts become 1.
            If value < 1 Then
                value = 1
            End If
            _Copies = value
        End Set
    End Property

    ''' <summary>
    ''' ReadOnly(True) keeps the property grid from editing this; the description points users to
    ''' the printer setup dialog.
    ''' </summary>
    <System.ComponentModel.Category("Page Setup"),
    System.ComponentModel.Browsable(True),
    System.ComponentModel.ReadOnly(True),
    System.ComponentModel.Bindable(False),
    System.ComponentModel.DefaultValue("True"),
    System.ComponentModel.DesignOnly(False),
    System.ComponentModel.Description("Page Orientation landscape/portrait(change using the printer setup dialog)")>
    Public Property PageOrientation As PageOrients
        Get
            Return _PageOrientation
        End Get
        Set(value As PageOrients)
            _PageOrientation = value
        End Set
    End Property
    <System.ComponentModel.Category("Page Setup"),
System.ComponentModel.Browsable(True),
System.ComponentModel.ReadOnly(True),
System.ComponentModel.Bindable(False),
System.ComponentModel.DefaultValue("True"),
System.ComponentModel.DesignOnly(False),
System.ComponentModel.Description("Page Margins in inches x 100(change using the printer setup dialog)")>
    Public Property PageWidth As Single
        Get
            Return _w
        End Get
        Set(value As Single)
            ' The value is stored in an Integer, so a fraction is rounded away, e.g. 850.6 becomes
            ' 851.
            _w = value
        End Set
    End Property

    <System.ComponentModel.Category("Page Setup"),
System.ComponentModel.Browsable(True),
System.ComponentModel.ReadOnly(True),
System.ComponentModel.Bindable(False),
System.ComponentModel.DefaultValue("True"),
System.ComponentModel.DesignOnly(False),
System.ComponentModel.Description("Page Height in inches x 100(change using the printer setup dialog)")>
    Public Property PageHeight As Single
        Get
            Return _h
        End Get
        Set(value As Single)
            _h = value
        End Set
    End Property

    <System.ComponentModel.Category("Page Setup"),
System.ComponentModel.Browsable(True),
System.ComponentModel.ReadOnly(False),
System.ComponentModel.Bindable(False),
System.ComponentModel.DefaultValue("True"),
System.ComponentModel.DesignOnly(False),
System.ComponentModel.Description("Page Margins in inches")>
    Public Property MarginTop As Single
        Get
            Return _MarginTop
        End Get
        Set(value As Single)
            ' NaN needs its own test because NaN < 25 is False; without it, NaN would pass
            ' through. Example: 10 becomes 25.
            If value < minMargin Or Single.IsNaN(value) Then
                value = minMargin
            End If
            _MarginTop = value

        End Set
    End Property

    <System.ComponentModel.Category("Page Setup"),
System.ComponentModel.Browsable(True),
System.ComponentModel.ReadOnly(False),
System.ComponentModel.Bindable(False),
System.ComponentModel.DefaultValue("True"),
System.ComponentModel.DesignOnly(False),
System.ComponentModel.Description("Page Margins in inches")>
    Public Property MarginBottom As Single
        Get
            Return _MarginBottom
        End Get
        Set(value As Single)
            If value < minMargin Or Single.IsNaN(value) Then
                value = minMargin
            End If

            _MarginBottom = value

        End Set
    End Property

    <System.ComponentModel.Category("Page Setup"),
System.ComponentModel.Browsable(True),
System.ComponentModel.ReadOnly(False),
System.ComponentModel.Bindable(False),
System.ComponentModel.DefaultValue("True"),
System.ComponentModel.DesignOnly(False),
System.ComponentModel.Description("Page Margins in inches")>
    Public Property MarginLeft As Single
        Get
            Return _MarginLeft
        End Get
        Set(value As Single)
            If value < minMargin Or Single.IsNaN(value) Then
                value = minMargin
            End If

            _MarginLeft = value

        End Set
    End Property

    <System.ComponentModel.Category("Page Setup"),
System.ComponentModel.Browsable(True),
System.ComponentModel.ReadOnly(False),
System.ComponentModel.Bindable(False),
System.ComponentModel.DefaultValue("True"),
System.ComponentModel.DesignOnly(False),
System.ComponentModel.Description("Page Margins in inches")>
    Public Property MarginRight As Single
        Get
            Return _MarginRight
        End Get
        Set(value As Single)
            If value < minMargin Or Single.IsNaN(value) Then
                value = minMargin
            End If
            _MarginRight = value

        End Set
    End Property

    Private _MarginTop As Single = 25
    Private _MarginBottom As Single = 25
    Private _MarginLeft As Single = 25
    Private _MarginRight As Single = 25

    ''' <summary>
    ''' A new PrintDocument's PrinterSettings name the system default printer, which becomes the
    ''' starting PrinterName.
    ''' </summary>
    Public Sub New()
        'default to the system's default printer name
        Dim printd As Printing.PrintDocument = New Printing.PrintDocument()
        Dim s = printd.PrinterSettings.PrinterName

        Me.PrinterName = s

    End Sub


End Class
