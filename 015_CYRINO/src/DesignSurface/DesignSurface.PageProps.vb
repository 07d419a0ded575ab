' Stores one page's settings (name, title block, border, browse folder, grid spacing and drawing
' scale), each starting from its initializer default. Only the scale count and its unit are public
' properties, shown in a property grid under the "Page" category and written straight through to
' their fields.
Imports System.ComponentModel

Namespace DesignSurface
''' <summary>
''' Serializable, so every field except the DesignSurface reference is serialized with the
''' page.
''' </summary>
<Serializable()> Public Class PageProps
    ''' <summary>
    ''' Serialization skips this field and does not run the constructor, so after deserialization it
    ''' stays Nothing until something sets it.
    ''' </summary>
    <NonSerialized()> Private DS As DesignSurface

    Sub New(cDS As DesignSurface)
        DS = cDS
    End Sub

    Private _Name As String = "New Page"
    Private _ShowTitleBlock As Boolean = True
    Private _BorderColor As System.Drawing.Color = System.Drawing.Color.Black
    Private _BorderWidth As Integer = 2
    Private _InitialBrowseDir As String
    Private _GridSpacing As Single = 0.5
    Private _ScaleToOneInch As Integer = 1
    Private _ScaleUOM As ScaleUOMs = ScaleUOMs.Inches

    ''' <summary>
    ''' Serialized pages store the enum's numeric value, so changing these numbers would change the
    ''' unit of saved pages.
    ''' </summary>
    Public Enum ScaleUOMs
        Inches = 0
        Feet = 1
        Miles = 2
        Meters = 3
    End Enum

    <Category("Page")> _
    <Browsable(True)> _
     <System.ComponentModel.ReadOnly(False)> _
     <Bindable(False)> _
    <Description("Page")> _
    <DefaultValue("True")> _
    <DesignOnly(False)> _
    Public Property ScaleToOneInch() As Integer
        Get
            Return _ScaleToOneInch
        End Get
        Set(ByVal value As Integer)
            ' Any integer is stored unchecked, including zero or negative values.
            _ScaleToOneInch = value
        End Set
    End Property

    <Category("Page")> _
    <Browsable(True)> _
     <System.ComponentModel.ReadOnly(False)> _
     <Bindable(False)> _
    <Description("Page")> _
    <DefaultValue("True")> _
    <DesignOnly(False)> _
    Public Property ScaleUOM() As PageProps.ScaleUOMs
        Get
            Return _ScaleUOM
        End Get
        Set(ByVal value As PageProps.ScaleUOMs)
            _ScaleUOM = value
        End Set
    End Property

End Class
End Namespace
