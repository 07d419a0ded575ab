''' <summary>
''' Holds project-wide display defaults, drawing title text, the unit system and the project file
''' name. It also references the 3D model draw data and calc zones. Setting FileName keeps
''' JustFileName in step.
''' </summary>
Public Class ProjectProperties
    Public DefShowLumLabels As Boolean = True
    Public DefShowTemplates As Boolean = False
    Public ShowLumLabelsAtAimPoint As Boolean = False
    Public CompanyName As String

    Public Title As String
    Public Description As String
    Public DrawingNumber As String
    Public Designer As String
    Public Comments As String
    Public [Date] As String
    Private m_FileName As String
    Public Scale As String = "Not to Scale"

    Public JustFileName As String
    Public DrawData3DModel As CYRINO.DesignSurface.Drawing.DrawData

    Public CalcZones As Illustration_CalcZones

    Public Enum UOMs
        English
        Metric
    End Enum

    Public UnitOfMesaure As UOMs = UOMs.English


    Public Overridable Function Clone() As Object
        ' MemberwiseClone is shallow, so a clone shares DrawData3DModel and CalcZones with the
        ' original.
        Clone = CType(Me.MemberwiseClone(), ProjectProperties)
    End Function


    Public Property FileName() As String
        Get
            Return m_FileName
        End Get
        Set(ByVal value As String)
            m_FileName = value
            Try
                ' JustFileName keeps only the name, so "dir\plan.xml" gives "plan.xml"; if path
                ' parsing throws, it becomes empty.
                Me.JustFileName = System.IO.Path.GetFileName(value)
            Catch ex As Exception
                JustFileName = ""
            End Try
        End Set
    End Property

End Class
