Namespace My.Resources
    ''' <summary>
    ''' Pictures and cursors of the design surface, embedded from the Resources folder (blank
    ''' placeholders). Cursors are the bytes of .cur files.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources
        ''' <summary>
        ''' Copies the whole embedded resource CYRINO.&lt;name&gt; into memory. The name must
        ''' include the extension, such as .cur or .png. A missing resource leaves s as Nothing, and
        ''' CopyTo then throws.
        ''' </summary>
        Private Function GetBytes(ByVal name As String) As Byte()
            Using s As IO.Stream = GetType(Resources).Assembly.GetManifestResourceStream("CYRINO." & name), m As New IO.MemoryStream
                s.CopyTo(m)
                Return m.ToArray()
            End Using
        End Function
        ''' <summary>
        ''' Decodes the PNG from the in-memory bytes, then copies it so the returned Bitmap no
        ''' longer depends on the MemoryStream that the Using block disposes.
        ''' </summary>
        Private Function GetImage(ByVal name As String) As Bitmap
            Using m As New IO.MemoryStream(GetBytes(name & ".png")), b As New Bitmap(m)
                Return New Bitmap(b)
            End Using
        End Function
        ''' <summary>
        ''' Each cursor property returns a new byte array on every read, so a caller can change or
        ''' keep its array without affecting others.
        ''' </summary>
        Friend ReadOnly Property Blank As Byte()
            Get
                Return GetBytes("Blank.cur")
            End Get
        End Property
        Friend ReadOnly Property Hover As Byte()
            Get
                Return GetBytes("Hover.cur")
            End Get
        End Property
        Friend ReadOnly Property Hover2 As Byte()
            Get
                Return GetBytes("Hover2.cur")
            End Get
        End Property
        Friend ReadOnly Property Add As Byte()
            Get
                Return GetBytes("Add.cur")
            End Get
        End Property
        Friend ReadOnly Property HoverColumn As Byte()
            Get
                Return GetBytes("HoverColumn.cur")
            End Get
        End Property
        ''' <summary>
        ''' Each picture property decodes the resource anew on every read and returns a new Bitmap
        ''' that the caller owns and should dispose.
        ''' </summary>
        Friend ReadOnly Property tshadowdownright As Bitmap
            Get
                Return GetImage("tshadowdownright")
            End Get
        End Property
        Friend ReadOnly Property tshadowdownleft As Bitmap
            Get
                Return GetImage("tshadowdownleft")
            End Get
        End Property
        Friend ReadOnly Property tshadowdown As Bitmap
            Get
                Return GetImage("tshadowdown")
            End Get
        End Property
        Friend ReadOnly Property tshadowright As Bitmap
            Get
                Return GetImage("tshadowright")
            End Get
        End Property
        Friend ReadOnly Property tshadowtopright As Bitmap
            Get
                Return GetImage("tshadowtopright")
            End Get
        End Property
        Friend ReadOnly Property Construct_Callout As Bitmap
            Get
                Return GetImage("Construct_Callout")
            End Get
        End Property
        ''' <summary>
        ''' Manifest names are matched case-sensitively, so this string must equal the embedded file
        ''' name exactly. A mismatch appears only when the property is read.
        ''' </summary>
        Friend ReadOnly Property Table As Bitmap
            Get
                Return GetImage("Table")
            End Get
        End Property
        Friend ReadOnly Property Image As Bitmap
            Get
                Return GetImage("Image")
            End Get
        End Property
        Friend ReadOnly Property Text As Bitmap
            Get
                Return GetImage("Text")
            End Get
        End Property
        Friend ReadOnly Property Move As Bitmap
            Get
                Return GetImage("Move")
            End Get
        End Property
        Friend ReadOnly Property LockIcon As Bitmap
            Get
                Return GetImage("LockIcon")
            End Get
        End Property
        Friend ReadOnly Property check_blue_0 As Bitmap
            Get
                Return GetImage("check_blue_0")
            End Get
        End Property
        Friend ReadOnly Property check_blue_1 As Bitmap
            Get
                Return GetImage("check_blue_1")
            End Get
        End Property
        Friend ReadOnly Property UpDownArrow As Bitmap
            Get
                Return GetImage("UpDownArrow")
            End Get
        End Property
        Friend ReadOnly Property bg_Hot10 As Bitmap
            Get
                Return GetImage("bg_Hot10")
            End Get
        End Property
    End Module
End Namespace
