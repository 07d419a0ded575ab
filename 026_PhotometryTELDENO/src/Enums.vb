''' <summary>
''' Shared enumerations and two plain data structures used across the photometry code for file
''' formats, plot choices, symmetry, units and luminaire classification. Nothing here has behaviour;
''' the values travel as options and fields. Several enums alias one member to another, so two names
''' can share one underlying number, which matters when values are compared, switched on or
''' converted to integers.
''' </summary>
Public Class Enums
    Public Enum ImgFormats
        png
        jpg
        gif
        bmp
    End Enum

    Public Enum PlotTypes
        Polar
        Cartesian
        Cone
        IsoFc
        IsoCa
        RoadwayCOU
        Lcs
        IsoFcLrg
        SimplePolar
        SimpleLCS
    End Enum

    Public Enum Symmetry
        UnSymmetrical
        Symmetrical
        QuadSymmetrical
        ''' <summary>
        ''' Asymmetrical and UnSymmetrical are both 0, so a Select Case cannot tell them apart, and
        ''' which name ToString returns for 0 is not defined.
        ''' </summary>
        Asymmetrical = UnSymmetrical
    End Enum
    ''' <summary>
    ''' Same three members and values as Symmetry, without the alias.
    ''' </summary>
    Public Enum Symmetry2
        UnSymmetrical
        Symmetrical
        QuadSymmetrical
    End Enum
    Public Enum DistanceTypes
        ''' <summary>
        ''' Numbering starts at 1, so a default-initialised DistanceTypes field holds 0, which
        ''' matches no member.
        ''' </summary>
        Feet = 1
        Meters = 2
    End Enum
    Public Enum TiltTypes
        None
        Include
        File
    End Enum

    Public Enum PolarPlotStyles
        Normal
        MirrorAxis
        ShowVertCone
    End Enum

    Public Enum ShadeStyles
        WhiteToBack
        BlackToWhite
    End Enum

    Public Enum LegendStyle
        None
        Full
        MaxCd
        Vertical
        EasyByCandelas
        Horizontal_BelowPlot
        NEMA
        Centered
    End Enum

    Public Enum FloodAngleTypes
        Field
        Beam
    End Enum
    Public Enum CoordSystemTypes
        TypeC
        TypeB
    End Enum
    Public Enum NewLineTextTypes
        PlainText
        HTML
    End Enum
    Public Enum FileTypes
        IESNA91
        Eulumdat
        OWLPhotometry
    End Enum
    ''' <summary>
    ''' No explicit values, so declaration order fixes the numbers (Format2002 is 0, [String] is 7);
    ''' inserting or reordering members changes them.
    ''' </summary>
    Public Enum FileFormatTypes
        Format2002
        Format2000
        Format1995
        Format1991
        Format1986
        Eulumdat
        OWLPhotometry
        ''' <summary>
        ''' Brackets are needed because String is a keyword.
        ''' </summary>
        [String]
    End Enum
    Public Enum OutPutFormat
        Image
        SVG
    End Enum

    Public Enum FormatTypes
        TypeC
        TypeB
    End Enum
    Public Enum CdTableTypes
        Original
        OriginalFileData
        TypeC
        TypeB
        TypeBAxial
        ''' <summary>
        ''' Brackets are needed because Default is a keyword.
        ''' </summary>
        [Default]
        noquad
    End Enum

    Public Enum PhotometryType
        ''' <summary>
        ''' Ctype takes its number from FormatTypes.TypeC (0), so converting between the two enums
        ''' by integer keeps the meaning.
        ''' </summary>
        [Ctype] = FormatTypes.TypeC
    End Enum
    Public Enum PhotometryTypes
        Reflector = FormatTypes.TypeC
    End Enum

    Public Enum HorTypes
        BI_180
        BI_270
        QUAD_90
        ASYM_360
        SinglePlane
    End Enum

    Public Enum LuminaireSide
        HouseSide
        StreetSide
    End Enum
    Public Enum RoadwayPlaneTypes
        Street
        House
        ''' <summary>
        ''' InFront shares Street's value of 0.
        ''' </summary>
        InFront = Street
    End Enum
    Public Enum LuminousOpeningTypes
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
    Public Enum IlluminationTypes
        FootCandle
        Lux
        UVC
    End Enum
    Public Enum RoomCalculationTypes
        byIlluminanceLevel
        byFixtureCount
    End Enum
    ''' <summary>
    ''' Three string fields, each Nothing in a default instance.
    ''' </summary>
    Public Structure Bug
        Public B As String
        Public U As String
        Public G As String
    End Structure
    ''' <summary>
    ''' Eleven zone values, two totals, eleven matching Percent fields and MaxPercent, all Single
    ''' and 0 by default; nothing here fills them.
    ''' </summary>
    Public Structure LCSValues
        Public FL As Single
        Public FM As Single
        Public FH As Single
        Public FVH As Single
        Public BL As Single
        Public BM As Single
        Public BH As Single
        Public BVH As Single
        Public UL As Single
        Public UH As Single
        Public TL As Single

        Public UForwardTotal As Single
        Public UBackTotal As Single

        Public FLPercent As Single
        Public FMPercent As Single
        Public FHPercent As Single
        Public FVHPercent As Single
        Public BLPercent As Single
        Public BMPercent As Single
        Public BHPercent As Single
        Public BVHPercent As Single
        Public ULPercent As Single
        Public UHPercent As Single
        Public TLPercent As Single
        Public MaxPercent As Single
    End Structure
End Class
