' Holds what every plot shares: the data object, the session settings, and layout options that
' derived plots read directly through protected fields. The public properties only read and write
' those fields, with no checks, so they take effect only if set before the derived class draws.
Imports System.Drawing

Public MustInherit Class clsPlot
    Protected DC As DataClass
    Protected ss As SessionSettings
    ''' <summary>
    ''' Image width in pixels; derived plots size their drawing area from it.
    ''' </summary>
    Protected mWidth As Integer = 290
    Protected mShowLegend As Boolean = True
    Protected mTransParent As Boolean = True
    Protected mShowTicks As Boolean = True
    ''' <summary>
    ''' Height of the title band; a derived plot may lower it, as clsCartesion does for a "NONE"
    ''' title.
    ''' </summary>
    Protected plotTop As Integer = 15
    Private mBorderColor As System.Drawing.Color

    Public Property Transparent() As Boolean
        Get
            Return mTransParent
        End Get
        Set(ByVal value As Boolean)
            mTransParent = value
        End Set
    End Property

    Public Property BorderColor() As System.Drawing.Color
        Get
            Return mBorderColor
        End Get
        Set(value As System.Drawing.Color)
            mBorderColor = value
        End Set
    End Property

    Public Property ShowTicks() As Boolean
        Get
            Return mShowTicks
        End Get
        Set(ByVal value As Boolean)
            mShowTicks = value
        End Set
    End Property

    Public Property ShowLegend() As Boolean
        Get
            Return mShowLegend
        End Get
        Set(ByVal value As Boolean)
            mShowLegend = value
        End Set
    End Property

    Public Property Width() As Integer
        Get
            Return mWidth
        End Get
        Set(ByVal value As Integer)
            mWidth = value
        End Set
    End Property

    ''' <summary>
    ''' setting must not be Nothing, since the border colour is read from it here.
    ''' </summary>
    Public Sub New(ByVal Data As DataClass, ByVal setting As SessionSettings)
        DC = Data
        ss = setting
        mBorderColor = ss.Color_Border
    End Sub
End Class
