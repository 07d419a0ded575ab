' Base class for the plot renderers, holding the photometric data and session settings passed to
' the constructor. It also holds layout options (width, legend, transparency, ticks, title band
' height) that derived classes read while drawing. The constructor reads the border color from the
' settings, so the settings object must not be Nothing.
Option Strict On

Imports System.Drawing

Public MustInherit Class clsPlot

#Region "Member Variables"

    Protected DC As DataClass
    Protected ss As SessionSettings

    ''' <summary>
    ''' Defaults: 290-pixel width, legend shown, transparent background and a 15-pixel title band.
    ''' </summary>
    Protected mWidth As Integer = 290
    Protected mShowLegend As Boolean = True
    Protected mTransParent As Boolean = True
    Protected mShowTicks As Boolean = True
    ''' <summary>
    ''' Height of the title band above the plot; derived classes read and may change it.
    ''' </summary>
    Protected plotTop As Integer = 15

    Private mBorderColor As System.Drawing.Color

#End Region

#Region "Public Properties"

    Public Property Transparent() As Boolean
        Get
            Return mTransParent
        End Get
        Set(ByVal Value As Boolean)
            mTransParent = Value
        End Set
    End Property

    Public Property BorderColor() As System.Drawing.Color
        Get
            Return mBorderColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            mBorderColor = Value
        End Set
    End Property

    Public Property ShowTicks() As Boolean
        Get
            Return mShowTicks
        End Get
        Set(ByVal Value As Boolean)
            mShowTicks = Value
        End Set
    End Property

    Public Property ShowLegend() As Boolean
        Get
            Return mShowLegend
        End Get
        Set(ByVal Value As Boolean)
            mShowLegend = Value
        End Set
    End Property

    Public Property Width() As Integer
        Get
            Return mWidth
        End Get
        Set(ByVal Value As Integer)
            mWidth = Value
        End Set
    End Property

#End Region

    Public Sub New(ByVal Data As DataClass, ByVal setting As SessionSettings)
        DC = Data
        ss = setting
        mBorderColor = ss.Color_Border
    End Sub

End Class
