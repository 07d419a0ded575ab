' Holds one project's descriptive metadata, display defaults and linked drawing data as public
' fields. Setting FileName also derives JustFileName, and Clone returns a shallow copy.
Imports CYRINO.GraphicObjects
Imports CYRINO.VisualObjects
Public Class ProjectProperties
	Dim m_FileName As String

	Public CompanyName As String
	Public Title As String
	Public Description As String
	Public DrawingNumber As String
	Public Designer As String
	Public Comments As String
	Public [Date] As String
	Public LastOpenDate As String
	Public Scale As String = "Not to Scale"
	Public JustFileName As String
	Public SyncTitleBlocks As Boolean = True
	Public DrawData3DModel As CYRINO.DesignSurface.Drawing.DrawData
	Public CalcZones As Illustration_CalcZones
	Public bgImageFiles As List(Of String)
	Enum UOMs
		English
		Metric
	End Enum
	Public UnitOfMesaure As UOMs = UOMs.English


	Property FileName As String
		Get
			Return m_FileName
		End Get
		Set(ByVal Value As String)
			m_FileName = Value
			Try
				' Invalid path text makes GetFileName throw; JustFileName then falls back to empty
				' instead of failing the assignment.
				JustFileName = IO.Path.GetFileName(Value)
			Catch ex As Exception
				JustFileName = ""
			End Try

		End Set
	End Property

	''' <summary>
	''' MemberwiseClone copies references, so the clone shares DrawData3DModel, CalcZones and the
	''' bgImageFiles list with the original.
	''' </summary>
	Public Overridable Function Clone() As Object
		Return Me.MemberwiseClone
	End Function

	Public DefShowLumLabels As Boolean = True
	Public DefShowTemplates As Boolean = True
	Public DefShowCalcOutlines As Boolean = True
	Public DefShowStatOutlines As Boolean = True
	Public DefShowMaskOutlines As Boolean = True
	Public DefShowLumLabelsAtAimPoint As Boolean = False


End Class
