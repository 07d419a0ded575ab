''' <summary>
''' Unit labels and the illuminance multiplier used by the plots and HTML reports of one DataClass.
''' PhotomTeldeno.UnitsOfIlumination writes them; the defaults are the photometric (footcandle) ones.
''' </summary>
Public Class ReportHelper
    Public IllumMult As Single = 1.0F
    Public IllumTag As String = " fc"
    Public luminanceText As String = "Luminance"
    Public IlluminanceText As String = "Illuminance"
    Public FootCandleText As String = "Footcandle"
    Public CandelaText As String = "Candela"
    Public CandelaAbbrev As String = "Cd"
    Public LumenText As String = "Lumen"
    Public LumensText As String = "Lumens"
    Public LumenAbbrev As String = "lm"
    Public LuminousText As String = "Luminous"
    Public PhotometricText As String = "Photometric"
    Public Property PolarCandelaText As String = "Candela Distribution"
    Public ISOCandelaText As String = "Isocandela Plot"
    Public ISOIlluminanceText As String = "Isofootcandle Plot"

    Public Sub New(ByVal myDataClass As DataClass)
    End Sub
End Class
