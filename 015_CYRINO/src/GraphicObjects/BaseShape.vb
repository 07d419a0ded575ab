Imports System.ComponentModel.Design
Imports System.Drawing

Namespace GraphicObjects

''' <summary>
''' Abstract shape that adds border, fill and opacity settings to BaseRectangle.
''' </summary>
<Serializable()> Public MustInherit Class BaseShape : Inherits BaseRectangle
    ''' <summary>
    ''' Starts at 255, the fully opaque end of the range.
    ''' </summary>
    Protected m_Opacity As Integer = 255

#Region " Drawing Properties "
    ''' <summary>
    ''' By default a shape is filled white and has a thin dark gray border.
    ''' </summary>
    Protected m_FillStyle As Enums.FillStyles = Enums.FillStyles.Fill

    ''' <summary>
    ''' These fields are Protected, so a subclass can read or write them directly and skip any
    ''' override of the matching public property.
    ''' </summary>
    Protected m_BorderColor As Color = Color.DarkGray
    Protected m_BorderStyle As Enums.BorderStyles = Enums.BorderStyles.Thin
    Protected m_fillColor As Color = Color.White

    ''' <summary>
    ''' The setter stores the value as given, with no check. Because the property is Overridable, a
    ''' subclass that must react to a style change can override it and call the base setter.
    ''' </summary>
    <System.ComponentModel.Category("Appearance"), _
    System.ComponentModel.Browsable(True), _
    System.ComponentModel.ReadOnly(False), _
    System.ComponentModel.Bindable(False), _
    System.ComponentModel.DefaultValue("True"), _
    System.ComponentModel.DesignOnly(False), _
    System.ComponentModel.DisplayName("Border Style"), _
    System.ComponentModel.Description("Object border style.")> _
    Public Overridable Property BorderStyle() As Enums.BorderStyles
        Get
            Return m_BorderStyle
        End Get
        Set(ByVal Value As Enums.BorderStyles)
            m_BorderStyle = Value
        End Set
    End Property

    ''' <summary>
    ''' BorderColor takes any Color value and stores it unchanged, with no validation. It stays
    ''' independent of BorderStyle.
    ''' </summary>
    <System.ComponentModel.Category("Appearance"), _
    System.ComponentModel.Browsable(True), _
    System.ComponentModel.ReadOnly(False), _
    System.ComponentModel.Bindable(False), _
    System.ComponentModel.DefaultValue("True"), _
    System.ComponentModel.DesignOnly(False), _
    System.ComponentModel.DisplayName("Border Color"), _
    System.ComponentModel.Description("Object border line color")> _
    Public Overridable Property BorderColor() As Color
        Get
            Return m_BorderColor
        End Get
        Set(ByVal Value As Color)
            m_BorderColor = Value
        End Set
    End Property

    ''' <summary>
    ''' FillStyle and FillColor are stored separately. Changing the style never alters the stored
    ''' color, so the color survives switching the style away from Fill and back.
    ''' </summary>
    <System.ComponentModel.Category("Appearance"), _
    System.ComponentModel.Browsable(True), _
    System.ComponentModel.ReadOnly(False), _
    System.ComponentModel.Bindable(False), _
    System.ComponentModel.DefaultValue("True"), _
    System.ComponentModel.DesignOnly(False), _
    System.ComponentModel.DisplayName("Fill Style"), _
    System.ComponentModel.Description("Object back style.")> _
    Public Overridable Property FillStyle() As Enums.FillStyles
        Get
            Return m_FillStyle
        End Get
        Set(ByVal Value As Enums.FillStyles)
            m_FillStyle = Value
        End Set
    End Property

    ''' <summary>
    ''' The fill color is kept even when FillStyle is not Fill. Nothing in this class reads it, so
    ''' whether it appears depends on the code that draws the shape.
    ''' </summary>
    <System.ComponentModel.Category("Appearance"), _
    System.ComponentModel.Browsable(True), _
    System.ComponentModel.ReadOnly(False), _
    System.ComponentModel.Bindable(False), _
    System.ComponentModel.DefaultValue("True"), _
    System.ComponentModel.DesignOnly(False), _
    System.ComponentModel.DisplayName("Fill Color"), _
    System.ComponentModel.Description("Page item fill color. Only if the fillstyle is Fill")> _
      Public Overridable Property FillColor() As Color
        Get
            Return m_fillColor
        End Get
        Set(ByVal Value As Color)
            m_fillColor = Value
        End Set
    End Property

    ''' <summary>
    ''' This property has no DisplayName attribute, so a property grid shows it under its own name.
    ''' The other appearance properties here show a spaced display name.
    ''' </summary>
    <System.ComponentModel.Category("Appearance"), _
     System.ComponentModel.Browsable(True), _
     System.ComponentModel.ReadOnly(False), _
     System.ComponentModel.Bindable(False), _
     System.ComponentModel.DefaultValue("True"), _
     System.ComponentModel.DesignOnly(False), _
     System.ComponentModel.Description("Displays the object with as semi-transparent. 255 being non-transparent, 0 being almost invisble.")> _
    Public Overridable Property Opacity() As Integer
        Get
            ' The getter returns the stored value. It is 255 until set, and after any set through
            ' this property it lies between 100 and 255. Subclasses writing m_Opacity directly can
            ' store values outside that range.
            Return m_Opacity
        End Get
        Set(ByVal Value As Integer)
            ' Values are clamped to the range 100 to 255. For example, 300 becomes 255 and 20
            ' becomes 100, so the stored value is never below 100.
            If Value > 255 Then Value = 255
            ' The upper bound is tested first. Because 100 is below 255, the two tests never
            ' conflict: 150 passes both unchanged.
            If Value < 100 Then Value = 100 ' I doubt anyone would want the shape to be invisible..
            ' Only the clamped value reaches the field, so an input of 1000 reads back as 255.
            m_Opacity = Value
        End Set
    End Property

#End Region

End Class
End Namespace
