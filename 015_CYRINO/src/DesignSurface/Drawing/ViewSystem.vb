' Holds view settings: horizontal and vertical angles with their cached cosines and sines, a scale
' factor, a size factor, a three-coordinate center and a viewport center. Setting an angle through
' HorizontalAngle or VerticalAngle recomputes that angle's cosine and sine. Clone copies every
' field into a new instance.
Imports CYRINO.Imaging.Common
Imports CYRINO.GraphicObjects
Imports System.Drawing.Imaging

Namespace DesignSurface.Drawing
''' <summary>
''' Marked Serializable, so every private field is part of the serialized state, including the
''' cached trig values and the angles.
''' </summary>
<Serializable()> Public Class ViewSystem
    Private m_CosH As Double = 1.0
    Private m_CosV As Double = 1.0
    Private m_SinH As Double
    Private m_SinV As Double
    Private m_ScaleFactor As Double = 1.0
    Private m_SizeFactor As Double = 1.0
    Private m_Center As type_3D
    Private mVPCenter As type_2D
    ''' <summary>
    ''' Center and VPCenter are rebuilt from their components through Assign3D and Assign2D rather
    ''' than assigned directly.
    ''' </summary>
    Public Function Clone() As ViewSystem
        Return New ViewSystem With
            {
        .m_CosH = m_CosH,
        .m_CosV = m_CosV,
        .m_SinH = m_SinH,
        .m_SinV = m_SinV,
        .m_ScaleFactor = m_ScaleFactor,
        .m_SizeFactor = m_SizeFactor,
                    .m_Center = Assign3D(m_Center.X, m_Center.Y, m_Center.Z),
                    .mVPCenter = Assign2D(mVPCenter.X, mVPCenter.Y),
                    .mHorAngle = mHorAngle,
                    .mVertAngle = mVertAngle
        }


    End Function
    ''' <summary>
    ''' The trig properties can be written directly. Doing so leaves the stored angles unchanged, so
    ''' they can then disagree with HorizontalAngle and VerticalAngle.
    ''' </summary>
    Public Property CosH() As Double
        Get
            Return m_CosH
        End Get
        Set(ByVal value As Double)
            m_CosH = value
        End Set
    End Property
    Public Property CosV() As Double
        Get
            Return m_CosV
        End Get
        Set(ByVal value As Double)
            m_CosV = value
        End Set
    End Property
    Public Property SinH() As Double

        Get
            Return m_SinH
        End Get
        Set(ByVal value As Double)
            m_SinH = value
        End Set
    End Property
    Public Property SinV() As Double
        Get
            Return m_SinV
        End Get
        Set(ByVal value As Double)
            m_SinV = value
        End Set
    End Property
    Public Property ScaleFactor() As Double
        Get
            Return m_ScaleFactor
        End Get
        Set(ByVal value As Double)
            m_ScaleFactor = value
        End Set
    End Property
    Public Property SizeFactor() As Double
        Get
            Return m_SizeFactor
        End Get
        Set(ByVal value As Double)
            m_SizeFactor = value
        End Set
    End Property
    Public Property Center() As type_3D
        Get
            Return m_Center
        End Get
        Set(ByVal value As type_3D)
            m_Center = value
        End Set
    End Property
    Public Property VPCenter() As type_2D
        Get
            Return mVPCenter
        End Get
        Set(ByVal value As type_2D)
            mVPCenter = value
        End Set
    End Property
    ''' <summary>
    ''' The angles are stored as Double but exposed as Integer, so the getters convert to Integer
    ''' and the setters accept only whole values.
    ''' </summary>
    Private mHorAngle As Double = 45
    Private mVertAngle As Double = 45
    Public Property HorizontalAngle() As Integer
        Get
            Return mHorAngle
        End Get
        Set(value As Integer)
            ' Stores the angle, then refreshes CosH and SinH from it; VerticalAngle does the same
            ' for CosV and SinV.
            mHorAngle = value
            Dim cosine = System.Math.Cos(value * 0.017453293)
            Dim sine = System.Math.Sin(value * 0.017453293)
            CosH = cosine
            SinH = sine
        End Set
    End Property
    Public Property VerticalAngle() As Integer
        Get
            Return mVertAngle
        End Get
        Set(value As Integer)
            mVertAngle = value
            Dim cosine = System.Math.Cos(value * 0.017453293)
            Dim sine = System.Math.Sin(value * 0.017453293)
            CosV = cosine
            SinV = sine
        End Set
    End Property

End Class
End Namespace
