Namespace My.Resources
    ''' <summary>
    ''' Icons of the drawing views and schedules, embedded from the Resources folder (blank
    ''' placeholders).
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources
        ''' <summary>
        ''' Opens the embedded resource named CYRINO.VisualObjects.&lt;name&gt;.png and decodes it.
        ''' If no resource has that name, GetManifestResourceStream returns Nothing and building the
        ''' Bitmap throws, so the property that asked for it fails only when it is read.
        ''' </summary>
        Private Function GetImage(ByVal name As String) As Bitmap
            ' A Bitmap made from a stream needs that stream to stay open for as long as the Bitmap
            ' lives. Copying it into a second Bitmap lets the Using block dispose both the stream
            ' and the first Bitmap.
            Using s As IO.Stream = GetType(Resources).Assembly.GetManifestResourceStream("CYRINO.VisualObjects." & name & ".png"), b As New Bitmap(s)
                Return New Bitmap(b)
            End Using
        End Function
        ''' <summary>
        ''' Each property calls GetImage on every read, so every read decodes the resource again and
        ''' returns a new Bitmap that the caller owns and should dispose. A caller that shows an
        ''' icon often can keep one instance.
        ''' </summary>
        Friend ReadOnly Property Print_LuminaireLocations As Bitmap
            Get
                Return GetImage("Print_LuminaireLocations")
            End Get
        End Property
        Friend ReadOnly Property Print_LuminaireSchedule As Bitmap
            Get
                Return GetImage("Print_LuminaireSchedule")
            End Get
        End Property
        Friend ReadOnly Property Print_PowerZones As Bitmap
            Get
                Return GetImage("Print_PowerZones")
            End Get
        End Property
        Friend ReadOnly Property Print_Statistics As Bitmap
            Get
                Return GetImage("Print_Statistics")
            End Get
        End Property
        Friend ReadOnly Property Print_SurfaceSchedule As Bitmap
            Get
                Return GetImage("Print_SurfaceSchedule")
            End Get
        End Property
        Friend ReadOnly Property Print_TitleBlock As Bitmap
            Get
                Return GetImage("Print_TitleBlock")
            End Get
        End Property
        Friend ReadOnly Property Refresh As Bitmap
            Get
                Return GetImage("Refresh")
            End Get
        End Property
        ''' <summary>
        ''' Manifest resource names are matched case-sensitively. The string passed here must match
        ''' the embedded file name exactly, and a mismatch shows only when the property is read.
        ''' </summary>
        Friend ReadOnly Property ViewEast As Bitmap
            Get
                Return GetImage("ViewEast")
            End Get
        End Property
        Friend ReadOnly Property ViewNE As Bitmap
            Get
                Return GetImage("ViewNE")
            End Get
        End Property
        Friend ReadOnly Property ViewNW As Bitmap
            Get
                Return GetImage("ViewNW")
            End Get
        End Property
        Friend ReadOnly Property ViewNorth As Bitmap
            Get
                Return GetImage("ViewNorth")
            End Get
        End Property
        Friend ReadOnly Property ViewPLAN As Bitmap
            Get
                Return GetImage("ViewPLAN")
            End Get
        End Property
        Friend ReadOnly Property ViewSE As Bitmap
            Get
                Return GetImage("ViewSE")
            End Get
        End Property
        Friend ReadOnly Property ViewSW As Bitmap
            Get
                Return GetImage("ViewSW")
            End Get
        End Property
        Friend ReadOnly Property ViewSouth As Bitmap
            Get
                Return GetImage("ViewSouth")
            End Get
        End Property
        Friend ReadOnly Property ViewWest As Bitmap
            Get
                Return GetImage("ViewWest")
            End Get
        End Property
    End Module
End Namespace
