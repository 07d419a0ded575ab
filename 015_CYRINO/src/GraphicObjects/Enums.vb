Namespace GraphicObjects
    ''' <summary>
    ''' Shared enumerations for graphic objects, nested so they are referenced as Enums.Name.
    ''' </summary>
    Public Class Enums
        ''' <summary>
        ''' Fill and Solid share value 1, so the enum has three names but two values, and ToString
        ''' on 1 may give either name.
        ''' </summary>
        Enum FillStyles
            None = 0
            Fill = 1
            Solid = 1
        End Enum

        ''' <summary>
        ''' Widths rise one step per member from None at 0 to Thickest at 6, with Thicker2 and
        ''' Thicker3 between Thicker and Thickest.
        ''' </summary>
        Enum BorderStyles
            None = 0
            Thin = 1
            Thick = 2
            Thicker = 3
            Thicker2 = 4
            Thicker3 = 5
            Thickest = 6
        End Enum

        ''' <summary>
        ''' All is 3, the same number as Rows Or Columns (1 Or 2), though the enum carries no Flags
        ''' attribute.
        ''' </summary>
        Enum CellBorderStyles
            None = 0
            Rows = 1
            Columns = 2
            All = 3
        End Enum
        ''' <summary>
        ''' Vertical is 1, the same value as TextOrientations.Vertical90, while this enum has no
        ''' counterpart for 2.
        ''' </summary>
        Enum CellTextOrientations
            Horizontal = 0
            Vertical = 1
        End Enum
        ''' <summary>
        ''' The five states are numbered 0 to 4 in declaration order.
        ''' </summary>
        Enum EditorStates
            NotUsed = 0
            Finished = 1
            OnGoing = 2
            Exiting = 3
            Exited = 4
        End Enum
        ''' <summary>
        ''' PlaceNew is -1, below None, so it is the only negative grip type. The rest run from 0 to
        ''' 19.
        ''' </summary>
        Enum GripTypes
            PlaceNew = -1
            None = 0
            Locked = 1
            Move = 2
            Size_N = 3
            Size_S = 4
            Size_E = 5
            Size_W = 6
            Size_NW = 7
            Size_NE = 8
            Size_SW = 9
            Size_SE = 10
            Move_Start = 11
            Move_End = 12
            Editor = 13
            Button = 14
            CheckBox = 15
            VerticalScroll = 16
            ZoomRectangle = 17
            SelectionRectangle = 18
            Pan = 19
        End Enum
        Enum GripperShapes
            Square = 0
            Ellipse = 1
        End Enum
        ''' <summary>
        ''' Widths start at 1, so there is no zero-width member.
        ''' </summary>
        Enum LineWidths
            Thin = 1
            Medium = 2
            Thick = 3
            Thicker = 4
            Thickest = 5
        End Enum
        Enum ImagePixelFormats
            Bitmap = 0
            Metafile = 1
        End Enum
        Enum PointStyles
            Cross = 0
            Diamond = 1
            Point = 2
            Square = 3
            Star = 4
            X = 5
            Point_and_Cross = 6
            Target = 7
            BoundCircle = 8
            ArcTarget = 9
        End Enum
        ''' <summary>
        ''' Center is 1 and Right is 2, even though Right is declared first. Code that casts or
        ''' compares these must use the values, not the declaration order.
        ''' </summary>
        Enum TextAlignments
            Left = 0
            Right = 2
            Center = 1
            Middle = 1
            CenterCenter = 1
            ''' <summary>
            ''' taLeft and taCenter alias 0 and 1; no ta name maps to Right's value 2.
            ''' </summary>
            taLeft = 0
            taCenter = 1
        End Enum
        ''' <summary>
        ''' For Numeric1Place to Numeric4Place the value equals the number of decimal places, for
        ''' example Numeric3Place is 3; NumericFloat at 5 breaks that pattern.
        ''' </summary>
        Enum TextFormats
            Text = 0
            Numeric1Place = 1
            Numeric2Place = 2
            Numeric3Place = 3
            Numeric4Place = 4
            NumericFloat = 5
        End Enum
        Enum TextOrientations
            Horizontal = 0
            Vertical90 = 1
            Vertical270 = 2
        End Enum
        Enum UOMs
            Inches = 0
            Feet = 1
            Millimeters = 2
            Meters = 3
            ''' <summary>
            ''' English and Metric are aliases of Inches (0) and Millimeters (2), so converting 0 or
            ''' 2 to a name may return either alias.
            ''' </summary>
            English = Inches
            Metric = Millimeters
        End Enum
        Enum VerticalAlignments
            Near = 0
            Center = 1
            Far = 2
            Top = 0
            Middle = 1
            Bottom = 2
            ''' <summary>
            ''' vtTop and vtMiddle repeat 0 and 1; value 2 has only the names Far and Bottom.
            ''' </summary>
            vtTop = 0
            vtMiddle = 1
        End Enum
        Enum XMLSaveModes
            Full = 0
            Template = 1
            SerializeOnly = 2
            SaveAs = 3
            RoundTrip = 4
            Clipboard = 5
            ''' <summary>
            ''' Copy and CopyPaste equal Clipboard (5), and UNDO below equals RoundTrip (4).
            ''' </summary>
            Copy = Clipboard
            CopyPaste = Clipboard
            ''' <summary>
            ''' Numbering jumps from 5 to 8, so no member has the value 6 or 7.
            ''' </summary>
            File = 8
            PageFull = 9
            PageOnly = 10
            Painting = 11
            UNDO = RoundTrip
        End Enum
        Enum Orientations
            ''' <summary>
            ''' Horizontal is the only member.
            ''' </summary>
            Horizontal = 0
        End Enum
        ''' <summary>
        ''' The four states are numbered 0 to 3 in declaration order.
        ''' </summary>
        Enum controlStates
            Normal = 0
            Hot = 1
            Down = 2
            Disabled = 3
        End Enum

    End Class
End Namespace
