Option Strict Off
Imports System
Imports System.ComponentModel
Namespace GraphicObjects
    ''' <summary>
    ''' Label shape that adds text content, font, colour and alignment to BaseShape. A new label
    ''' starts as a 150 by 150 box at (10, 10).
    ''' </summary>
    <Serializable()> Public MustInherit Class BaseLabel
        Inherits BaseShape
        ''' <summary>
        ''' Each new label creates its own default Verdana 9-point font object.
        ''' </summary>
        Protected m_TextColor As Color = Color.Black, m_TextFont As Font = New Font("Verdana", 9, FontStyle.Regular, GraphicsUnit.Point)
        ''' <summary>
        ''' Text starts as an empty string rather than Nothing, so Text and FieldValue return a
        ''' usable string on a new label.
        ''' </summary>
        Protected m_Text As String = ""

        ''' <summary>
        ''' The three text layout defaults give left-aligned, horizontal text centred vertically;
        ''' Center here is value 1, the same as Middle and vtMiddle.
        ''' </summary>
        Protected m_TextAlign As Enums.TextAlignments = Enums.TextAlignments.Left
        Protected m_TextOrientation As Enums.TextOrientations = Enums.TextOrientations.Horizontal
        Protected m_VerticalAlign As Enums.VerticalAlignments = Enums.VerticalAlignments.Center
        ''' <summary>
        ''' Curvature defaults to 7 and is Protected with no property in this class, so only derived
        ''' shapes can read or change it.
        ''' </summary>
        Protected m_Curvature As Integer = 7
        ''' <summary>
        ''' Nothing in this class assigns textRect, so it stays an empty Rectangle at (0, 0) with
        ''' zero size until other code sets it.
        ''' </summary>
        Public textRect As Rectangle
        ''' <summary>
        ''' Field initializers, including the default font, run after the BaseShape constructor and
        ''' before this body.
        ''' </summary>
        Public Sub New()
            Height = 150
            Width = 150
            SetPosition(New Point(10, 10))
        End Sub

        ''' <summary>
        ''' These attributes only shape how a PropertyGrid shows the property: the Appearance group,
        ''' the display name and the description.
        ''' </summary>
        <CategoryAttribute("Appearance"),
        BrowsableAttribute(True),
        DefaultValueAttribute("True"),
        ReadOnlyAttribute(False),
        BindableAttribute(False),
        DesignOnly(False),
        DisplayName("Text Vertical Align"),
        DescriptionAttribute("Object text alignment, vertically.")>
        Overridable Property TextVerticalAlign() As Enums.VerticalAlignments
            Get
                Return m_VerticalAlign
            End Get
            Set(ByVal value As Enums.VerticalAlignments)
                ' The setter stores the value as given, with no range check, so an integer cast to
                ' the enum outside 0 to 2 is kept as well.
                m_VerticalAlign = value
            End Set
        End Property
        <CategoryAttribute("Appearance"),
      BrowsableAttribute(True),
     DefaultValueAttribute("True"),
     ReadOnlyAttribute(False),
     BindableAttribute(False),
     DesignOnly(False),
     DescriptionAttribute("Object text orientation."),
      DisplayName("Text Orientation")>
        Overridable Property TextOrientation() As Enums.TextOrientations
            Get
                Return m_TextOrientation
            End Get
            Set(ByVal value As Enums.TextOrientations)
                ' Any value is kept here too, including numbers beyond Vertical270 (2).
                m_TextOrientation = value
            End Set
        End Property
        <CategoryAttribute("Appearance"),
     BrowsableAttribute(True),
    DefaultValueAttribute("True"),
    ReadOnlyAttribute(False),
    BindableAttribute(False),
    DesignOnly(False),
    DescriptionAttribute("Object text font."),
     DisplayName("Text Font")>
        Overridable Property TextFont() As Font
            Get
                Return m_TextFont
            End Get
            Set(ByVal value As Font)
                ' Only the reference is replaced; Nothing is accepted and stored as is.
                m_TextFont = value
            End Set
        End Property
        <CategoryAttribute("Appearance"),
    BrowsableAttribute(True),
   DefaultValueAttribute("True"),
   ReadOnlyAttribute(False),
   BindableAttribute(False),
   DesignOnly(False),
   DescriptionAttribute("Object text color."),
    DisplayName("Text Color")>
        Overridable Property TextColor() As Color
            Get
                Return m_TextColor
            End Get
            Set(ByVal value As Color)
                ' Color is a structure, so the label keeps its own copy of the value passed in.
                m_TextColor = value
            End Set
        End Property
        <CategoryAttribute("Appearance"),
        BrowsableAttribute(True),
       DefaultValueAttribute("True"),
       ReadOnlyAttribute(False),
       BindableAttribute(False),
       DesignOnly(False),
       DescriptionAttribute("Text align within the object."),
        DisplayName("Text Align")>
        Overridable Property TextAlign() As Enums.TextAlignments
            Get
                Return m_TextAlign
            End Get
            Set(ByVal value As Enums.TextAlignments)
                ' Center, Middle and CenterCenter all store 1, so reading the property back cannot
                ' tell which name the caller used.
                m_TextAlign = value
            End Set
        End Property
        ''' <summary>
        ''' Without a DisplayName attribute the grid shows this under Content with the plain name
        ''' Text.
        ''' </summary>
        <CategoryAttribute("Content"),
        BrowsableAttribute(True),
        DefaultValueAttribute("True"),
        ReadOnlyAttribute(False),
        BindableAttribute(False),
        DesignOnly(False),
        DescriptionAttribute("Text to be displayed over the object.")>
        Overridable Property Text() As String
            Get
                Return m_Text
            End Get
            Set(ByVal value As String)
                ' Nothing is stored as is, so Text can become Nothing after starting as an empty
                ' string.
                m_Text = value
            End Set
        End Property
        ''' <summary>
        ''' FieldValue is the label's Text. A value that CStr cannot convert throws
        ''' InvalidCastException.
        ''' </summary>
        Public Overrides Property FieldValue() As Object
            Get
                ' FieldValue goes through the overridable Text property, so a derived class that
                ' overrides Text changes FieldValue too.
                Return Text
            End Get
            Set(ByVal value As Object)
                ' CStr converts numbers using the current culture, for example 3.5 becomes "3.5"
                ' under an English culture.
                Text = CStr(value)
            End Set
        End Property

        ''' <summary>
        ''' Every assignment, True or False, sets IsEditing. The LabelGraphicEditor is created on
        ''' the first assignment only and reused after that. It stays bound to this label and to the
        ''' DesignSurface it was given at creation.
        ''' </summary>
        Public Overrides Property IsSelected() As Boolean
            Get
                Return MyBase.IsSelected
            End Get
            Set(ByVal value As Boolean)
                ' The base flag is set first, then IsEditing follows it, so deselecting a label
                ' also ends its editing state.
                MyBase.IsSelected = value
                IsEditing = value
                If Editor Is Nothing Then Editor = New Editors.LabelGraphicEditor(Me, DesignSurface)
            End Set
        End Property


    End Class
End Namespace
