''' <summary>
''' Groups the library's shared enumerations and two plain value structures inside one class, so
''' callers qualify them as, for example, Enums.HorTypes.BI_180. Members without explicit values
''' number from 0 in declaration order, so inserting a member shifts every later value. The enums
''' that assign explicit numbers keep their integers fixed whatever the order. Nothing here holds
''' logic or state.
''' </summary>
Public Class Enums

    Public Enum FileTypes As Integer
        IESNA91
        Eulumdat
        OWLPhotometry
    End Enum

    ''' <summary>
    ''' Every member has an explicit number from 0 to 7, so the stored integers stay stable. The
    ''' IESNA-year members run from newest (0) to oldest (4).
    ''' </summary>
    Public Enum FileFormatTypes As Integer
        Format2002 = 0
        Format2000 = 1
        Format1995 = 2
        Format1991 = 3
        Format1986 = 4
        Eulumdat = 5
        OWLPhotometry = 6
        [String] = 7
    End Enum

    ''' <summary>
    ''' Numbering starts at 1, so a DistanceTypes variable left at its default value holds 0, which
    ''' matches no member.
    ''' </summary>
    Public Enum DistanceTypes As Integer
        Feet = 1
        Meters = 2
    End Enum

    Public Enum IlluminationTypes As Integer
        FootCandle = 0
        Lux = 1    'Meters
        UVC = 2
    End Enum

    ''' <summary>
    ''' Symmetry and Symmetry2 have the same member names and values but are separate types, so
    ''' moving a value between them needs a conversion.
    ''' </summary>
    Public Enum Symmetry As Integer
        UnSymmetrical
        Symmetrical   'Bi-lateral symmetric horizontalling
        QuadSymmetrical   'Quad-lateral
    End Enum

    Public Enum Symmetry2 As Integer
        UnSymmetrical
        Symmetrical   'Bi-lateral symmetric horizontalling
        QuadSymmetrical   'Quad-lateral
    End Enum

    ''' <summary>
    ''' Indoor.CalcSpacingCriteria branches on each of these members to decide which candela planes
    ''' it reads for the 0° and 90° spacing criteria.
    ''' </summary>
    Public Enum HorTypes As Integer
        BI_180
        BI_270
        QUAD_90
        ASYM_360
        SinglePlane   'Like belgium plotted from 0 deg
    End Enum

    Public Enum CoordSystemTypes As Integer
        TypeC
        TypeB
    End Enum

    ''' <summary>
    ''' Same members as CoordSystemTypes. This is the type OWLPhotometry keeps as the original
    ''' photometry type before it rewrites a DataClass.
    ''' </summary>
    Public Enum FormatTypes As Integer
        TypeC
        TypeB
    End Enum

    Public Enum CdTableTypes As Integer
        Original
        OriginalFileData
        TypeC
        TypeB
        TypeBAxial
    End Enum

    Public Enum RoomCalculationTypes As Integer
        byIlluminanceLevel
        byFixtureCount
    End Enum

    Public Enum RoadwayPlaneTypes As Integer
        Street
        House
    End Enum

    Public Enum LuminaireSide As Integer
        HouseSide
        StreetSide
    End Enum

    Public Enum TiltTypes As Integer
        None
        Include
        File
    End Enum

    Public Enum NewLineTextTypes As Integer
        PlainText
        HTML
    End Enum

    Public Enum ShadeStyles As Integer
        WhiteToBack
        BlackToWhite
    End Enum

    Public Enum LegendStyle As Integer
        None
        Full
        MaxCd
    End Enum

    ''' <summary>
    ''' Explicit numbers 0–9 pin each plot kind to a fixed integer, so values stored as integers
    ''' keep their meaning.
    ''' </summary>
    Public Enum PlotTypes As Integer
        Polar = 0
        Cartesian = 1
        Cone = 2
        IsoFc = 3
        IsoCa = 4
        RoadwayCOU = 5
        Lcs = 6
        IsoFcLrg = 7
        SimplePolar = 8
        SimpleLCS = 9
    End Enum

    Public Enum PolarPlotStyles As Integer
        Normal
        MirrorAxis
        ShowVertCone
    End Enum

    Public Enum FloodAngleTypes As Integer
        Field
        Beam
    End Enum

    Public Enum ImgFormats As Integer
        png
        jpg
        gif
        bmp
    End Enum


    ''' <summary>
    ''' Plain container with no behaviour: absolute zone values first, then percentages and a
    ''' MaxPercent. Callers fill and read the fields directly.
    ''' </summary>
    Public Structure LCSValues
        'Values for each zone (Absolute)
        Dim FL As Single
        Dim FM As Single
        Dim FH As Single
        Dim FVH As Single
        Dim BL As Single
        Dim BM As Single
        Dim BH As Single
        Dim BVH As Single
        Dim UL As Single
        Dim UH As Single
        Dim TL As Single
        Dim UForwardTotal As Single
        Dim UBackTotal As Single

        'Percents for each zone
        Dim FLPercent As Single
        Dim FMPercent As Single
        Dim FHPercent As Single
        Dim FVHPercent As Single
        Dim BLPercent As Single
        Dim BMPercent As Single
        Dim BHPercent As Single
        Dim BVHPercent As Single
        Dim ULPercent As Single
        Dim UHPercent As Single
        Dim TLPercent As Single
        Dim MaxPercent As Single
    End Structure

    Public Enum LuminousOpeningTypes As Integer
        PointSource
        Rectangular
        Circular
        Ellipse
        Ellipse0_180
        Ellipse90_270
        Sphere
        VerticalCylinder
        VerticalEllipseCylinder
        Undetermined
    End Enum

    Public Structure Bug
        Dim B As String
        Dim U As String
        Dim G As String
    End Structure

End Class
