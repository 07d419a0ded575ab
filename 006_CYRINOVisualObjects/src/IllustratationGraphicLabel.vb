' Draws a two-line label: the title in the main font, joined to the label text by " - " when that
' text is not empty, with ScaleText underneath in a regular font two points smaller. Draw rebuilds
' DrawData from scratch on every call, sizes the label to fit both lines, adds a border only when
' a border style is set, and renders at X, Y. The X and Y setters keep the container-relative
' position in step. The size properties convert between surface scale units and pixels.
Imports System.ComponentModel
Imports CYRINO.DesignSurface.Drawing
Imports CYRINO.GraphicObjects
Imports System.Drawing.Text
Public Class IllustratationGraphicLabel : Inherits LabelGraphic
    Protected m_Caption As String
    Protected m_ScaleText As String = ""
    Protected m_Title As String = ""

    ''' <summary>
    ''' Defaults give a bold underlined Verdana caption, centred, with no border, so Draw adds no
    ''' background rectangle until BorderStyle is changed.
    ''' </summary>
    Public Sub New()
        Id = CreateNewId()
        m_TextFont = New Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point)
        m_BorderStyle = Enums.BorderStyles.None
        m_FillStyle = Enums.FillStyles.Solid
        m_TextAlign = Enums.TextAlignments.Center
        m_BorderStyle = Enums.BorderStyles.None
        m_BorderColor = Color.White
    End Sub

    <Category("Content"), Browsable(False), [ReadOnly](False), Bindable(False), DefaultValue("True"), DesignOnly(False), Description("")>
    Public Overloads Property ScaleText() As String
        Get
            Return m_ScaleText
        End Get
        Set(ByVal Value As String)
            m_ScaleText = Value
        End Set
    End Property

    <Category("Content"), Browsable(False), [ReadOnly](False), Bindable(False), DefaultValue("True"), DesignOnly(False), Description("")>
    Public Overloads Property Title() As String
        Get
            Return m_Title
        End Get
        Set(ByVal Value As String)
            m_Title = Value
        End Set
    End Property

    <Category("Appearance"), Browsable(False), [ReadOnly](False), Bindable(False), DefaultValue("True"),
    DesignOnly(False), Description("Allow label to resize based on contents")>
    Public Overrides Property AutoSize() As Boolean
        Get
            Return m_AutoSize
        End Get
        Set(ByVal Value As Boolean)
            m_AutoSize = Value
        End Set
    End Property

    <Category("Position"), Browsable(False), [ReadOnly](False), Bindable(False), DefaultValue("True"), DesignOnly(False),
    Description("Set position from the left edge")>
    Public Overrides Property X() As Single
        Get
            Return m_X
        End Get
        Set(ByVal Value As Single)
            m_X = Value
            ' Keeps m_XinContainer relative to the parent; for example, X = 150 with the container
            ' at 100 stores 50.
            Dim T As PointF = TranslateOutContainer() ' Get parent container X position
            m_XinContainer = m_X - T.X ' Calculate it's position inside it
        End Set
    End Property

    <Category("Position"), Browsable(False), [ReadOnly](False), Bindable(False), DefaultValue("True"), DesignOnly(False),
    Description("Set position from the top edge")>
    Public Overrides Property Y() As Single
        Get
            Return m_Y
        End Get
        Set(ByVal Value As Single)
            m_Y = Value
            Dim T As PointF = TranslateOutContainer() ' Get parent container Y position
            m_YinContainer = m_Y - T.Y ' Calculate it's position inside it
        End Set
    End Property

    <Category("Position"), Browsable(False), [ReadOnly](False), Bindable(False), DefaultValue("True"), DesignOnly(False),
    DisplayName("Size Height"), Description("Object height scaled accordingly.")>
    Public Overrides Property SizeHeight() As Single
        Get
            ' Height is held in pixels; the surface converts it to the vertical scale unit, and
            ' the setter converts back.
            Return DesignSurface.Surface.GetScaleFromPixel_V(Height)
        End Get
        Set(ByVal Value As Single)
            Height = DesignSurface.Surface.GetScaleToPixel_V(Value)
        End Set
    End Property

    <Category("Position"), Browsable(False), [ReadOnly](False), Bindable(False), DefaultValue("True"), DesignOnly(False),
    DisplayName("Size Width"), Description("Object width scaled accordingly.")>
    Public Overrides Property SizeWidth() As Single
        Get
            Return DesignSurface.Surface.GetScaleFromPixel_H(Width)
        End Get
        Set(ByVal Value As Single)
            Width = DesignSurface.Surface.GetScaleToPixel_H(Value)
        End Set
    End Property

    Public Overrides Sub Draw(g As Graphics)
        ' The caption is rebuilt on each call: Title "Map" and text "North" give "Map - North",
        ' and with empty text it is just the title.
        m_Caption = m_Title
        If m_Text <> "" Then
            m_Caption &= " - " & m_Text
        End If
        ' Clearing first stops items from earlier draws from piling up, since every call adds the
        ' text and border again.
        DrawData.Clear()

        If m_Height < 10 Then m_Height = 12 ' Set default  height
        Dim Space As Int32 = 1
        ' The second-line font keeps the family but drops bold and underline; a 9 pt caption gives
        ' a 7 pt subtext.
        Dim subtextFont As New Font(m_TextFont.FontFamily, m_TextFont.Size - 2, Drawing.FontStyle.Regular, Drawing.GraphicsUnit.Point)
        ' This width comes from the previous Draw call, because m_Width is only measured again
        ' further down, after the text is added.
        Dim textArea As Rectangle = New Rectangle(0, 0, m_Width + Space, m_TextFont.Height) ' Get area for text

        m_Height = m_TextFont.Height + Space + subtextFont.Height
        If m_Text <> "" Then m_Height += Space + subtextFont.Height
        DrawData.CollectionText.AddPlainText(m_Caption, textArea, m_TextFont, m_TextColor, m_TextAlign, m_VerticalAlign, 0, 0, g) ' Draw the text

        ' Vertical layout example: with a caption font height of 15 and a subtext height of 12,
        ' the second line starts at 17, zone3 ends at 29 and the final height becomes 31.
        Dim zone3 As Single = textArea.Height + Space

        ' Draw value
        Dim zone4Area As New Rectangle(0, zone3 + Space, m_Width, subtextFont.Height)
        zone3 += zone4Area.Height + Space

        DrawData.CollectionText.AddPlainText(m_ScaleText, zone4Area, subtextFont, m_TextColor, m_TextAlign, m_VerticalAlign, 0, 0, g) ' Draw the text

        ' Create string format for text
        Dim SF As StringFormat = New StringFormat
        SF.Alignment = m_TextAlign ' Apply TextAlign
        SF.LineAlignment = m_VerticalAlign ' Apply VerticalAlign
        ' The width is the wider of the two measured lines plus 12 pixels of padding, so a long
        ' ScaleText can make the label wider than its caption.
        m_Width = g.MeasureString(m_Caption, m_TextFont, New PointF(0, 0), SF).Width + 12
        Dim width2 As Single = g.MeasureString(m_ScaleText, subtextFont, New PointF(0, 0), SF).Width + 12
        SF.Dispose()
        If width2 > m_Width Then
            m_Width = width2
        End If
        m_Height = zone3 + (Space * 2)
        If m_BorderStyle <> Enums.BorderStyles.None Then DrawData.CollectionPolygon.AddRectangle(New Rectangle(0, 0, m_Width, m_Height), m_BorderColor, m_BorderStyle, m_FillStyle, m_fillColor, m_Opacity)

        ' All collected items are drawn offset by the label's X, Y position.
        DrawData.Draw(g, X, Y)

    End Sub

    Public Overrides Sub CreateGripperSet()
        ' Leaves the label with no grippers at all.
        GripperItems.Clear()
    End Sub
End Class
