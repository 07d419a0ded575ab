Imports CYRINO.DesignSurface.Drawing.Common
Imports CYRINO.DesignSurface.Drawing.UDT_Line
Imports CYRINO.DesignSurface.Drawing.UDT_Polygon
Imports CYRINO.DesignSurface.Utility

Namespace GraphicObjects
''' -------------------------------------------------------------------
''' <summary>
''' Defines an image graphic.
''' </summary>
''' -------------------------------------------------------------------
Partial Public Class ImageGraphic
    Inherits BaseRectangle
    Implements IGraphicObject

    ''' <summary>
    ''' With ratio 1 and the lock on, each setter sets both sides, so the object starts 650 by 650
    ''' at (10, 10). Thumbnail failures are swallowed while there is no image.
    ''' </summary>
    Public Sub New()

        ' instance values
        Me.Height = 650
        Me.Width = 650
        Me.SetPosition(New Point(10, 10))

    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Flags the object as active.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Overrides Property IsSelected() As Boolean
        Get
            Return MyBase.IsSelected
        End Get
        Set(ByVal Value As Boolean)
            ' Setting either value marks the object as editing.
            MyBase.IsSelected = Value
            ' The editor is created once and reused. DrawScalingRuler casts it, so the ruler
            ' relies on this.
            Me.IsEditing = True
            ' load the editor dialog
            If Me.Editor Is Nothing Then
                ' instantiate new editor for this object
                Me.Editor = New Editors.ImageGraphicEditor(Me, Me.DesignSurface)
            End If
        End Set
    End Property

    Protected m_Image As Image
    ''' <summary>
    ''' This is a display-size rendering rebuilt by UpdateImageView, and it is replaced by the print
    ''' bitmap while printing.
    ''' </summary>
    Private m_Image2 As Image
    Protected Friend m_ImageRef As String
    Protected m_ImageIsReadonly As Boolean = False

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''   Object fieldvalue is used to bind the object to a field that is updated 
    '''   during database import/export procedures.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    <System.ComponentModel.Category("Content")> _
    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.ReadOnly(False)> _
    <System.ComponentModel.Bindable(False)> _
    <System.ComponentModel.DefaultValue("True")> _
    <System.ComponentModel.DesignOnly(False)> _
    <System.ComponentModel.Description("")> _
    Public Overrides Property FieldValue() As Object
        Get
            Return Me.Image
        End Get
        Set(ByVal Value As Object)
            Try
                ' An Image is stored directly. Any other value fails the conversion and is treated
                ' as a file name.
                Me.Image = Value
            Catch ex As Exception
                ' cannot assign value
                Dim fileName As String = Me.DesignSurface.WorkingDirectory & Value
                ' "empty" in any case clears both images. ImageRef stays, and the object is not
                ' invalidated.
                Try
                    ' pull it from the file name specified
                    If Value.ToLower = "empty" Then
                        m_Image = Nothing
                        m_Image2 = Nothing
                    Else
                        ' get file name to display
                        m_ImageRef = Value
                        ' The path is relative to the working directory, no copy is made, and a
                        ' failed load keeps the previous image.
                        Me.SetImageFromFile(fileName, False)
                    End If


                Catch ex2 As Exception
                    ' cannot load image
                End Try
            End Try
        End Set
    End Property

    <System.ComponentModel.Category("Content")> _
    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.ReadOnly(False)> _
    <System.ComponentModel.Bindable(False)> _
    <System.ComponentModel.DefaultValue("True")> _
    <System.ComponentModel.DesignOnly(False)> _
    <System.ComponentModel.Description("")> _
    Public Property ImageIsReadonly() As Boolean
        Get
            Return m_ImageIsReadonly
        End Get
        Set(ByVal Value As Boolean)
            m_ImageIsReadonly = Value
        End Set
    End Property

    ' ----------------------------------------------------------------------
    ''' <summary>
    '''   Text font type.
    ''' </summary>
    ' ----------------------------------------------------------------------
    Protected m_TextFont As Font = New Font("Verdana", 9, FontStyle.Regular, GraphicsUnit.Point)
    <System.ComponentModel.Category("Appearance")> _
    <System.ComponentModel.Browsable(True)> _
    <System.ComponentModel.ReadOnly(False)> _
    <System.ComponentModel.Bindable(False)> _
    <System.ComponentModel.DefaultValue("True")> _
    <System.ComponentModel.DesignOnly(False)> _
    <System.ComponentModel.DisplayName("Text Font")> _
    <System.ComponentModel.Description("Object text font.")> _
    Public Overridable Property TextFont() As Font
        get

            Return m_TextFont

        End Get

        Set(ByVal Value As Font)

            m_TextFont = Value

        End Set

    End Property

    ' ----------------------------------------------------------------------
    ''' <summary>
    '''   Text foreground color.
    ''' </summary>
    ' ----------------------------------------------------------------------
    Protected m_TextColor As Color = Color.Black
    <System.ComponentModel.Category("Appearance")> _
    <System.ComponentModel.Browsable(True)> _
    <System.ComponentModel.ReadOnly(False)> _
    <System.ComponentModel.Bindable(False)> _
    <System.ComponentModel.DefaultValue("True")> _
    <System.ComponentModel.DesignOnly(False)> _
    <System.ComponentModel.DisplayName("Text Color")> _
    <System.ComponentModel.Description("Object text color.")> _
    Public Overridable Property TextColor() As Color

        get

            Return m_TextColor

        End Get

        Set(ByVal Value As Color)

            m_TextColor = Value

        End Set

    End Property

    ' ----------------------------------------------------------------------
    ''' <summary>
    '''   Text placement within the object.
    ''' </summary>
    ' ----------------------------------------------------------------------
    Protected m_TextAlign As Enums.TextAlignments = Enums.TextAlignments.Left
    <System.ComponentModel.Category("Appearance")> _
    <System.ComponentModel.Browsable(True)> _
    <System.ComponentModel.ReadOnly(False)> _
    <System.ComponentModel.Bindable(False)> _
    <System.ComponentModel.DefaultValue("True")> _
    <System.ComponentModel.DesignOnly(False)> _
    <System.ComponentModel.DisplayName("Text Align")> _
    <System.ComponentModel.Description("Text align within the object.")> _
    Public Overridable Property TextAlign() As Enums.TextAlignments

        get

            Return m_TextAlign

        End Get

        Set(ByVal Value As Enums.TextAlignments)

            m_TextAlign = Value

        End Set

    End Property

    ' ----------------------------------------------------------------------
    ''' <summary>
    '''   Text.
    ''' </summary>
    ''' <remarks>
    '''   The property is used to show text over the object.
    ''' </remarks>
    ' ----------------------------------------------------------------------
    Protected m_Text As String = ""
    <System.ComponentModel.Category("Content")> _
    <System.ComponentModel.Browsable(True)> _
    <System.ComponentModel.ReadOnly(False)> _
    <System.ComponentModel.Bindable(False)> _
    <System.ComponentModel.DefaultValue("True")> _
    <System.ComponentModel.DesignOnly(False)> _
    <System.ComponentModel.Description("Text to be displayed over the object.")> _
    Public Overridable Property Text() As String

        Get

            Return m_Text

        End Get

        Set(ByVal Value As String)

            m_Text = Value

        End Set

    End Property

    ' ----------------------------------------------------------------------
    ''' <summary>
    '''   Image reference.
    ''' </summary>
    ''' <remarks>
    '''   The property is used to reference the image object.
    ''' </remarks>
    ' ----------------------------------------------------------------------
    <System.ComponentModel.Category("Content")> _
    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.ReadOnly(True)> _
    <System.ComponentModel.Bindable(False)> _
    <System.ComponentModel.DefaultValue("True")> _
    <System.ComponentModel.DesignOnly(False)> _
    <System.ComponentModel.Description("Reference name assigned to an image.")> _
    Public Overridable Property ImageRef() As String
        Get
            Return m_ImageRef
        End Get
        Set(ByVal Value As String)
            m_ImageRef = Value
        End Set
    End Property

    ' ----------------------------------------------------------------------
    ''' <summary>
    '''   Small preview of the image.
    ''' </summary>
    ' ----------------------------------------------------------------------
    <System.ComponentModel.Category("Content")> _
    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.ReadOnly(True)> _
    <System.ComponentModel.Bindable(False)> _
    <System.ComponentModel.DefaultValue(GetType(Image), "None")> _
    <System.ComponentModel.DesignOnly(False)> _
    <System.ComponentModel.Description("")> _
    Public Overridable ReadOnly Property Image_ThumbNail() As Image
        Get
            Return m_Image2
        End Get
    End Property

    ' ----------------------------------------------------------------------
    ''' <summary>
    '''   Image embedded in the object.
    ''' </summary>
    ' ----------------------------------------------------------------------
    <System.ComponentModel.Category("Content")> _
    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.ReadOnly(True)> _
    <System.ComponentModel.Bindable(False)> _
    <System.ComponentModel.DefaultValue(GetType(Image), "None")> _
    <System.ComponentModel.DesignOnly(False)> _
    <System.ComponentModel.Description("Add an image from a file to be displayed inside the object.")> _
    Public Overridable Property Image() As Image
        Get
            Return m_Image
        End Get
        Set(ByVal Value As Image)
            ' Assigning Nothing skips the reset, so the ratio and thumbnail keep their old values.
            m_Image = Value
            If Not m_Image Is Nothing Then
                ' reset scaling info
                Me.m_Ratio = m_Image.Width / m_Image.Height
                ' InitialWidth here is the image's pixel width.
                Me.CropData.InitialWidth = m_Image.Width
                ' This rounds to whole pixels and reapplies snap and aspect. With the lock on, the
                ' height becomes width / ratio; for example, 800x600 gives a ratio of 1.333 and
                ' 650 becomes 487.5.
                Me.SetSize(New Size(Me.Width, Me.Height))

                ' The thumbnail must be rebuilt because m_Image2 still holds the old picture.
                UpdateImageView(True)
                Me.InvalidateObject()
            End If
        End Set
    End Property

    ' ----------------------------------------------------------------------
    ''' <summary>
    '''   Indicates if the image aspect ratio is preserved.
    ''' </summary>
    ' ----------------------------------------------------------------------
    Private m_LockAspectRatio As Boolean = True
    <System.ComponentModel.Category("Appearance")> _
    <System.ComponentModel.Browsable(True)> _
    <System.ComponentModel.ReadOnly(False)> _
    <System.ComponentModel.Bindable(False)> _
    <System.ComponentModel.DefaultValue("True")> _
    <System.ComponentModel.DesignOnly(False)> _
    <System.ComponentModel.Description("The image retains the original size aspect.")> _
    Public Overridable Property LockAspectRatio() As Boolean
        get

            Return m_LockAspectRatio

        End Get

        Set(ByVal Value As Boolean)

            m_LockAspectRatio = Value

        End Set

    End Property

    ' ----------------------------------------------------------------------
    ''' <summary>
    '''   Aspect ratio.
    ''' </summary>
    ' ----------------------------------------------------------------------
    Protected Friend m_Ratio As Single = 1
    <System.ComponentModel.Category("Position")> _
    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.ReadOnly(True)> _
    <System.ComponentModel.Bindable(False)> _
    <System.ComponentModel.DefaultValue("True")> _
    <System.ComponentModel.DesignOnly(False)> _
    <System.ComponentModel.Description("")> _
    Public Property AspectRatio() As Single
        Get

            Return m_Ratio

        End Get

        Set(ByVal Value As Single)
            ' Width / m_Ratio relies on the ratio never being zero, so a zero becomes 1 (square).
            If Value = 0 Then Value = 1
            m_Ratio = Value
        End Set

    End Property

    <System.ComponentModel.Category("Position")> _
    <System.ComponentModel.Browsable(True)> _
    <System.ComponentModel.ReadOnly(False)> _
    <System.ComponentModel.Bindable(False)> _
    <System.ComponentModel.DefaultValue("True")> _
    <System.ComponentModel.DesignOnly(False)> _
    <System.ComponentModel.Description("")> _
    Public Shadows Property Scale() As String
        Get
            ' 1 (one) is always 100% scale. With no image loaded yet there is no scale to give.
            If Me.m_Image Is Nothing Then Return ""
            Return CInt(Me.Width / Me.m_Image.Width * 100) & "%"

        End Get
        Set(ByVal Value As String)
            Try
                ' The getter reports Width as a percentage of the image's pixel width. Here "50%"
                ' with a 650 px image sets the width to 325. Fractions round to a whole percent,
                ' and a missing image or bad text leaves the width unchanged.
                Value = Value.Replace("%", "")
                Value = CInt(Value) / 100
                Me.Width = Me.m_Image.Width * Value
            Catch ex As Exception
            End Try
        End Set
    End Property

    <System.ComponentModel.Category("Content")> _
   <System.ComponentModel.Browsable(False)> _
   <System.ComponentModel.ReadOnly(True)> _
   <System.ComponentModel.Bindable(False)> _
   <System.ComponentModel.DefaultValue("True")> _
   <System.ComponentModel.DesignOnly(False)> _
   <System.ComponentModel.Description("")> _
    Public Property IsResizing() As Boolean
        Get
            ' used to accelerate redraw
            ' and dp not render the object, i.e. background image.
            Return Me.m_IsResized
        End Get
        Set(ByVal Value As Boolean)
            Me.m_IsResized = Value
        End Set
    End Property

    ' ----------------------------------------------------------------------
    ''' <summary>
    '''   Optional image border.
    ''' </summary>
    ' ----------------------------------------------------------------------
    <System.ComponentModel.Category("Appearance")> _
    <System.ComponentModel.Browsable(True)> _
    <System.ComponentModel.ReadOnly(False)> _
    <System.ComponentModel.Bindable(False)> _
    <System.ComponentModel.DefaultValue("True")> _
    <System.ComponentModel.DesignOnly(False)> _
    <System.ComponentModel.DisplayName("Border Style")> _
    <System.ComponentModel.Description("Object border style.")> _
    Public Property BorderStyle() As Enums.BorderStyles
        Get
            Return m_BorderStyle
        End Get
        Set(ByVal Value As Enums.BorderStyles)
            m_BorderStyle = Value
        End Set
    End Property

    Private m_BorderStyle As Enums.BorderStyles = Enums.BorderStyles.None

    ' ----------------------------------------------------------------------
    ''' <summary>
    '''   Border color.
    ''' </summary>
    ' ----------------------------------------------------------------------
    Private m_BorderColor As Color = Color.Black
    <System.ComponentModel.Category("Appearance")> _
    <System.ComponentModel.Browsable(True)> _
    <System.ComponentModel.ReadOnly(False)> _
    <System.ComponentModel.Bindable(False)> _
    <System.ComponentModel.DefaultValue("True")> _
    <System.ComponentModel.DesignOnly(False)> _
    <System.ComponentModel.DisplayName("Border Color")> _
    <System.ComponentModel.Description("Object border line color")> _
    Public Overridable Property BorderColor() As Color
        Get
            Return m_BorderColor
        End Get
        Set(ByVal Value As Color)
            m_BorderColor = Value
        End Set
    End Property

    ' ----------------------------------------------------------------------
    ''' <summary>
    '''   Height (followed by SizeHeight property as copy).
    ''' </summary>
    ' ----------------------------------------------------------------------
    <System.ComponentModel.Category("Position")> _
    <System.ComponentModel.Browsable(True)> _
    <System.ComponentModel.ReadOnly(False)> _
    <System.ComponentModel.Bindable(False)> _
    <System.ComponentModel.DefaultValue("True")> _
    <System.ComponentModel.DesignOnly(False)> _
    <System.ComponentModel.DisplayName("Size Height")> _
    <System.ComponentModel.Description("Object height scaled accordingly.")> _
    Public Overrides Property SizeHeight() As Single
        Get

            Return Me.DesignSurface.Surface.GetScaleFromPixel_V(Height)

        End Get

        Set(ByVal Value As Single)

            ' The Height setter applies the 15-pixel minimum and the aspect ratio.
            Height = Me.DesignSurface.Surface.GetScaleToPixel_V(Value)
            If Me.LockAspectRatio Then m_Width = Height * Me.m_Ratio
            UpdateImageView(True)

        End Set

    End Property

    ' ----------------------------------------------------------------------
    ''' <summary>
    '''   Width (followed by SizeWidth property as copy).
    ''' </summary>
    ' ----------------------------------------------------------------------
    <System.ComponentModel.Category("Position")> _
    <System.ComponentModel.Browsable(True)> _
    <System.ComponentModel.ReadOnly(False)> _
    <System.ComponentModel.Bindable(False)> _
    <System.ComponentModel.DefaultValue("True")> _
    <System.ComponentModel.DesignOnly(False)> _
    <System.ComponentModel.DisplayName("Size Width")> _
    <System.ComponentModel.Description("Object width scaled accordingly.")> _
    Public Overrides Property SizeWidth() As Single
        Get

            Return Me.DesignSurface.Surface.GetScaleFromPixel_H(Width)

        End Get

        Set(ByVal Value As Single)

            ' The Width setter applies the 15-pixel minimum and the aspect ratio.
            Width = Me.DesignSurface.Surface.GetScaleToPixel_H(Value)
            If Me.LockAspectRatio Then Me.m_Height = Width / Me.m_Ratio
            UpdateImageView(True)

        End Set

    End Property

    ' ----------------------------------------------------------------------
    ''' <summary>
    '''   Height.
    ''' </summary>
    ' ----------------------------------------------------------------------
    <System.ComponentModel.Category("Position")> _
    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.ReadOnly(False)> _
    <System.ComponentModel.Bindable(False)> _
    <System.ComponentModel.DefaultValue("True")> _
    <System.ComponentModel.DesignOnly(False)> _
    <System.ComponentModel.Description("")> _
    Public Overrides Property Height() As Double
        Get

            Return m_Height

        End Get

        Set(ByVal Value As Double)

            m_Height = Value
            ' The 15-pixel minimum applies only to the side being set. The derived side can fall
            ' below it; for example, a width of 15 at ratio 4 gives a height of 3.75.
            If m_Height < 15 Then m_Height = 15
            If Me.LockAspectRatio Then m_Width = (Height * Me.m_Ratio)
            UpdateImageView(True)

        End Set

    End Property

    ' ----------------------------------------------------------------------
    ''' <summary>
    '''   Width.
    ''' </summary>
    ' ----------------------------------------------------------------------
    <System.ComponentModel.Category("Position")> _
    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.ReadOnly(False)> _
    <System.ComponentModel.Bindable(False)> _
    <System.ComponentModel.DefaultValue("True")> _
    <System.ComponentModel.DesignOnly(False)> _
    <System.ComponentModel.Description("")> _
    Public Overrides Property Width() As Double
        Get

            Return m_Width

        End Get

        Set(ByVal Value As Double)
            If Value < 15 Then Value = 15
            m_Width = Value
            ' A width of 650 at ratio 1.333 gives a height of 487.5.
            If Me.LockAspectRatio Then Me.m_Height = Width / Me.m_Ratio
            UpdateImageView(True)

        End Set

    End Property

    ''' --------------------------------------------------------------
    ''' <summary>
    '''   Create default grippers for the object.
    ''' </summary>
    ''' --------------------------------------------------------------
    Public Overrides Sub CreateGripperSet()
        Me.GripperItems.Clear()
        Me.GripperItems.Add(New GripperItem(Me, Enums.GripTypes.Size_S))
        Me.GripperItems.Add(New GripperItem(Me, Enums.GripTypes.Size_E))
        Me.GripperItems.Add(New GripperItem(Me, Enums.GripTypes.Size_SE))
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''   Replaces the current image with the image specified by the data source.
    ''' </summary>
    ''' <param name="FirstTimeLoaded">True to indicated the data is loaded for the first time.</param>
    ''' -----------------------------------------------------------------------------
    Public Overrides Function LoadDataSet(ByVal FirstTimeLoaded As Boolean) As Boolean

        Try
            ' This is False when the image cannot be loaded from the data source or its
            ' alternative and the object holds no image either, or when a metafile error or a
            ' missing surface throws. An image set before, such as from the file an insert
            ' picked, stays and counts.
            Return Me.SetImageFromFile(Me.DesignSurface.WorkingDirectory & Me.DataSource, False) OrElse Not Me.m_Image Is Nothing
        Catch ex As Exception
            Return False
        End Try

    End Function

    ' ----------------------------------------------------------------------
    ''' <summary>
    '''   Sets the image from disk.
    ''' </summary>
    ''' <param name="CopyImageFile">Indicates if the image file should be copied to the working directory.</param>
    ' ----------------------------------------------------------------------
    Public Function SetImageFromFile(ByVal FileName As String, ByVal CopyImageFile As Boolean) As Boolean
        ' The result is False when the copy fails or the bitmap cannot be loaded.
        Dim Result As Boolean = True

        ' copy imagefile
        If CopyImageFile Then
            ' copy image file 
            ' v1.0.0.1
            ImageRef = "images\Image_" & Me.Id & ".png"
            ' The name depends only on Id, so a later copy overwrites the same file. The bytes are
            ' copied, not converted.
            Dim FileInWorkingFolder As String = Me.DesignSurface.WorkingDirectory & m_ImageRef
            ' assure the path exists
            If Not IO.Directory.Exists(IO.Path.GetDirectoryName(FileInWorkingFolder)) Then
                ' This is outside the Try, so a directory failure throws to the caller.
                IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(FileInWorkingFolder))
            End If
            Try
                ' The case-insensitive compare keeps a file from being copied onto itself.
                If Not FileName.ToLower = FileInWorkingFolder.ToLower Then
                    System.IO.File.Copy(FileName, FileInWorkingFolder, True)
                    FileName = FileInWorkingFolder
                End If

            Catch ex As Exception
                ' After a failed copy, loading continues from the original path.
                MsgBox("Cannot copy to working directory. " & ex.Message)
                Result = False
            End Try
        End If

        ' The extension test is case-sensitive, so ".WMF" goes to the bitmap branch.
        If FileName.EndsWith(".wmf") Or FileName.EndsWith(".emf") Then
            ' open the file
            Try
                Dim metaFile As New System.Drawing.Imaging.Metafile(FileName)
                Me.Image = metaFile
                Return True
            Catch ex As Exception
                ' Metafile errors are rethrown and do not fall back to DataSource.
                Throw New Exception("Cannot open metafile '" & FileName & "'. " & ex.Message)
            End Try
        Else

            ' adjust path
            ' if file does not exit, look in the same folder as the DrawingXML file.
            If Not System.IO.File.Exists(FileName) Then
                ' The fallback order is the given path, then DataSource, then AltDataSource, all
                ' relative to the working directory.
                FileName = Me.DesignSurface.WorkingDirectory & Me.DataSource
            End If

            ' File does not exits in the current working folder adn not in the data source folder.
            ' Look in the alternate data source.
            If Not System.IO.File.Exists(FileName) Then
                FileName = Me.DesignSurface.WorkingDirectory & Me.AltDataSource
            End If

            ' open the file
            Try
                ' On a failure the previous image stays and False is returned.
                Me.Image = CYRINO.Imaging.ImagingUtility.GetImageFromFile(FileName)
                Return True
            Catch ex As Exception
                Result = False
            End Try

        End If

        ' This line is reached only after a failed bitmap load.
        Return Result

    End Function

    Public Overridable Sub ImageHasChanges()
    End Sub

    ''' <exclude />
    Public Overrides Function InvalidateZoom(ByVal Zoom As Single) As Boolean

        ' The thumbnail is built at the zoomed size, so every zoom change needs a rebuild.
        Me.UpdateImageView(True)

        Return True

    End Function

    ''' <exclude />
    Public Overrides Sub Print(ByVal g As System.Drawing.Graphics)

        ' isPrinting makes UpdateDrawData render the crop at object size instead of the zoomed
        ' thumbnail.
        Me.isPrinting = True
        ' This forces Draw to rebuild the draw data for this print pass.
        Me.m_Invalidated = True
        Me.Draw(g)
        Me.isPrinting = False

    End Sub

    ''' <exclude />
    Public Overrides Sub UpdateDrawData(ByVal g As Graphics)

        ' clear invalidation flag
        Me.m_Invalidated = False

        ' reset collection
        Me.DrawData.Clear()

        ' Rectangles are object-local because DrawData.Draw adds X and Y when painting.
        Dim BorderRect As Rectangle = New Rectangle(0, 0, CInt(Me.Width), CInt(Me.Height))
        Dim ImageRect As Rectangle = BorderRect
        If m_BorderStyle <> Enums.BorderStyles.None Then
            ' The border style's numeric value is used as the inset in pixels. For example, a
            ' value of 2 on 100x80 gives (2, 2, 96, 76).
            ImageRect = New Rectangle(m_BorderStyle, m_BorderStyle, BorderRect.Width - (m_BorderStyle * 2), BorderRect.Height - (m_BorderStyle * 2))
        End If

        If Not Me.m_Image Is Nothing Then
            ' Printing renders the crop at object size. The screen uses m_Image2, which
            ' UpdateImageView builds at zoomed size.
            If Me.isPrinting Then

                ' get cropped image for printing
                If Me.CropData.rect.Width > 2 AndAlso _
                   Me.CropData.rect.Height > 2 Then
                    ' A factor of 1 prints at the object's pixel size; a larger factor raises the
                    ' resolution.
                    Dim PrintScaleFactor As Single = 1  ' use 1 for rotuine scale
                    ' update scale factor
                    m_Image2 = New Bitmap(CInt(Me.Width * PrintScaleFactor), CInt(Me.Height * PrintScaleFactor))
                    ' m_Image2 is shared with the screen thumbnail and is replaced here.
                    Dim gI As Graphics = Graphics.FromImage(m_Image2)
                    ' Without CropImage the print bitmap stays empty.
                    If Not IsNothing(CropImage) Then
                        gI.DrawImage(CropImage, _
                               New Rectangle(0, 0, _
                                             CInt(Me.Width * PrintScaleFactor), _
                                             CInt(Me.Height * PrintScaleFactor)))
                    End If
                    gI.Dispose()
                    Me.DrawData.CollectionImage.AddImage(m_Image2, ImageRect)
                Else
                    ' A crop rectangle of 2 px or less prints the uncropped original.
                    Me.DrawData.CollectionImage.AddImage(m_Image, ImageRect)
                End If

            Else

                ' use the scaled down image
                Me.DrawData.CollectionImage.AddImage(m_Image2, ImageRect)

            End If

        Else
            ' no image, then draw the ImageRef
            ' alert the image is missing
            Dim sF2 As New StringFormat
            sF2.Alignment = StringAlignment.Center
            sF2.LineAlignment = StringAlignment.Center

            ' The placeholder goes straight to g at surface coordinates, not into DrawData. It is
            ' painted only on passes that rebuild the draw data.
            Dim errorRect As RectangleF = New RectangleF(Me.X, Me.Y, Me.Width, Me.Height)

            Dim ErrorText As String = "The view or image '" & m_ImageRef & "' does not exist."
            Dim ErrorColor As Color = Color.Red
            ' An empty ImageRef shows a blue prompt. A missing referenced file shows red text
            ' inside a red frame.
            If m_ImageRef = "" Then
                ErrorText = "Insert Image Here"
                ErrorColor = Color.Blue
            Else
                g.DrawRectangle(New Pen(Color.Red, 1), Me.X, Me.Y, CSng(Me.Width), CSng(Me.Height))
            End If

            g.DrawString(ErrorText, SystemFonts.CaptionFont, New SolidBrush(ErrorColor), errorRect, sF2)

        End If

        If Me.m_BorderStyle <> Enums.BorderStyles.None Then
            ' draw image border
            Me.DrawData.CollectionPolygon.AddRectangle(BorderRect, Me.m_BorderColor, Me.m_BorderStyle)
        End If

        ' text
        If Me.m_Text <> "" Then
            ' caption is positioned under the photo
            Me.m_CaptionRectangle = New Rectangle(0, CInt(Me.Height + 2), CInt(Me.Width), Me.m_TextFont.Height + 2)

            ' m_ScaleText is empty unless the scale is shown.
            Me.DrawData.CollectionText.AddPlainText(Me.m_Text & Me.m_ScaleText, Me.m_CaptionRectangle, Me.m_TextFont, Me.m_TextColor, Me.m_TextAlign, Enums.VerticalAlignments.Near, 0, 0, g)
        End If

        ' update the scale near attach point to recharge the collection based on scale
        Me.m_CaptionAttach.X = Me.m_CaptionRectangle.X
        ' The attach point keeps the caption's object-local position; the rectangle is then moved
        ' to surface coordinates.
        Me.m_CaptionAttach.Y = Me.m_CaptionRectangle.Y

        Me.m_CaptionRectangle.X += Me.X
        Me.m_CaptionRectangle.Y += Me.Y

    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''   Update the image preview.
    ''' </summary>
    ''' <param name="RefreshThumbnail">Determines if the thumbnail is regenerated.</param>
    ''' -----------------------------------------------------------------------------
    Public Overridable Sub UpdateImageView(ByVal RefreshThumbnail As Boolean)
        ' Purpose: update image
        Try

            ' False only marks the object dirty.
            If RefreshThumbnail Then

                ' get zoom factor
                Dim ImageZoomFactor As Single = Me.DesignSurface.Zoom

                ' note: WMF does not work as resizable thumbnail image

                ' create resized thumbnail, so that it is not rendered
                If Me.CropData.isCropped AndAlso _
                        Me.CropData.rect.Width > 2 AndAlso _
                        Me.CropData.rect.Height > 2 Then
                    ' use the cropped image to generate the display image
                    m_Image2 = New Bitmap(CInt(Me.m_Width * ImageZoomFactor), CInt(Me.m_Height * ImageZoomFactor))
                    ' The thumbnail is the object size times zoom. For example, 650 x 487.5 at
                    ' zoom 0.5 gives 325 x 244.
                    Dim gI As Graphics = Graphics.FromImage(m_Image2)
                    gI.DrawImage(CropImage, _
                           New Rectangle(0, 0, _
                                         CInt(Me.m_Width * ImageZoomFactor), _
                                         CInt(Me.m_Height * ImageZoomFactor)))
                    gI.Dispose()
                Else
                    ' use the original image
                    m_Image2 = New Bitmap(CInt(Me.m_Width * ImageZoomFactor), CInt(Me.m_Height * ImageZoomFactor))
                    ' Any failure, such as no image or no surface, is swallowed, and the object is
                    ' then not marked dirty.
                    Dim g As Graphics = Graphics.FromImage(m_Image2)
                    g.DrawImage(Me.m_Image, _
                           New Rectangle(0, 0, _
                                         CInt(Me.m_Width * ImageZoomFactor), _
                                         CInt(Me.m_Height * ImageZoomFactor)))
                    g.Dispose()
                End If
            End If

            ' mark object as dirty
            Me.m_Invalidated = True

        Catch exp As Exception
        End Try
    End Sub

    ''' <exclude />
    Public Overrides Sub SetSize(ByVal Value As System.Drawing.Size)

        ' These fields are written directly, so the 15-pixel minimum in the Width and Height
        ' setters does not apply here; only m_minSize does.
        If Value.Width < Me.m_minSize Then Value.Width = Me.m_minSize
        If Value.Height < Me.m_minSize Then Value.Height = Me.m_minSize

        ' Snapping is skipped when m_IgnoreSnap is set or when there is no surface yet, for
        ' example during construction.
        If Not m_IgnoreSnap And Not IsNothing(Me.DesignSurface) Then
            ' find closest gridline
            m_Width = Me.DesignSurface.Surface.FindSnap(Value.Width)
            m_Height = Me.DesignSurface.Surface.FindSnap(Value.Height)
        Else
            m_Width = Value.Width
            m_Height = Value.Height
        End If

        ' Both branches write m_Height from the requested size, so only the width keeps the
        ' snapped value. With the lock, a width of 650 at ratio 1.333 gives a height of 487.5.
        If Me.LockAspectRatio Then
            m_Height = Value.Width / Me.m_Ratio
        Else
            m_Height = Value.Height
        End If

        ' refresh thumbnail
        Me.UpdateImageView(True)

    End Sub

    ''' <exclude />
    Public Overrides Sub Draw(ByVal g As System.Drawing.Graphics)

        ' update image view if object was marked as dirty/invalid
        If Me.m_Invalidated Then
            ' The error text is cleared only on a rebuild, so a ruler error stays visible until
            ' the next invalidation.
            Me.m_ErrorText = ""
            UpdateImageView(True)
            ' rebuild the draw data collection
            Me.UpdateDrawData(g)
        End If

        Me.DrawData.Draw(g, Me.X, Me.Y)

        If Me.m_ShowScale Then
            ' The ruler shows only while this object is selected, focused and being mouse-resized.
            ' IsResizing is set even when the object is not focused.
            If Me.DesignSurface.IsMouseResizing And Me.DesignSurface.SelectedObject Is Me Then
                ' load and calculate scalar data only when resizing and it is the selected object
                Me.IsResizing = True
                If Me.IsFocused Then
                    ' draw the extended scale information data
                    Me.DrawScalingRuler(g)
                End If
            End If
        Else
            ' The percentage badge does not require this object to be the selected one.
            If Me.DesignSurface.IsMouseResizing Then
                If Me.IsFocused Then
                    Me.DrawScale(g)
                End If
            End If
        End If

        If Me.m_ErrorText <> "" Then
            ' display error
            Dim strFmtErr As New StringFormat
            strFmtErr.Alignment = StringAlignment.Center
            strFmtErr.LineAlignment = StringAlignment.Center
            g.DrawString(Me.m_ErrorText, SystemFonts.DefaultFont, Brushes.Red, Me.Bounds, strFmtErr)

            g.DrawRectangle(New Pen(Color.Red, 1), Me.Bounds)
        End If


    End Sub

    ''' <summary>
    ''' Draw the scale above the image.
    ''' </summary>
    ''' <param name="g"></param>
    Private Sub DrawScale(ByVal g As Graphics)

        ' build font
        Dim fontSizeF As Single = 12 * (1 / Me.DesignSurface.Zoom)
        ' The font is 12 divided by zoom so that it stays about 12 screen pixels.
        Dim fontSize As Integer = CInt(fontSizeF)

        Dim ScaleFont As New Font("Verdana", CSng(fontSize), FontStyle.Bold, GraphicsUnit.Pixel)

        Dim strFmt As New StringFormat
        strFmt.Alignment = StringAlignment.Near
        strFmt.LineAlignment = StringAlignment.Near

        strFmt.Alignment = StringAlignment.Center
        strFmt.LineAlignment = StringAlignment.Center

        Dim backColor As Color = Me.DesignSurface.DrawingHelper.GetSelectionColor(CYRINO.DesignSurface.Drawing.DrawGDIHelper.colorTypes.Focused)

        Dim uom As Enums.UOMs = Me.DesignSurface.Surface.UnitOfMeasure
        Dim scaleText As String = "Scale: " & Me.Scale


        Dim txtColor As Color = Me.DesignSurface.DrawingHelper.GetSelectionColor(CYRINO.DesignSurface.Drawing.DrawGDIHelper.colorTypes.Focused)

        Dim sz As SizeF = g.MeasureString(scaleText, ScaleFont, New Point(0, 0), strFmt)

        Dim bRect As New Rectangle(CInt(Me.X + 1), CInt(Me.Y + 1), CInt(sz.Width + 10), CInt(sz.Height + 4))

        Me.DesignSurface.DrawingHelper.DrawRoundedRectangle(g, bRect, txtColor, 1, txtColor, txtColor)
        g.DrawString(scaleText, ScaleFont, Brushes.White, bRect, strFmt)


    End Sub


    ''' <summary>
    ''' CropImage, CropData and ImageRef stay. A non-empty ImageRef then shows the red "does not
    ''' exist" placeholder.
    ''' </summary>
    Public Sub ClearImage()
        m_Image = Nothing
        m_Image2 = Nothing

        ' redraw
        InvalidateObject()
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''   Icon image that is displayed in the design surface toolbox.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Overrides ReadOnly Property IconImage() As Image Implements IGraphicObject.IconImage
        Get
            Return My.Resources.Image
        End Get
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''   Object implements an editor form.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Overrides ReadOnly Property HasEditor() As Boolean Implements IGraphicObject.HasEditor
        Get
            Return True
        End Get
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''   Open the object editor.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Overrides Function ShowEditor() As System.Windows.Forms.DialogResult Implements IGraphicObject.ShowEditor

        ' indicate to object that editor is about to open
        Me.IsEditing = True

        ' load the editor dialog
        If Me.Editor Is Nothing Then
            ' instantiate new editor for this object
            Me.Editor = New Editors.ImageGraphicEditor(Me, Me.DesignSurface)
        End If

        ' check to see if image is loaded
        If IsNothing(Me.Image) Then
        End If

        ' open editor
        Return Me.Editor.Show()

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''   Object name.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Overrides ReadOnly Property Name() As String Implements IGraphicObject.Name
        Get
            Return "Image Graphic"
        End Get
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''   Behavior property used to indicate if the object should show the scale.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Private m_ShowScale As Boolean = False

    <System.ComponentModel.Category("Content")> _
    <System.ComponentModel.Browsable(False)> _
   <System.ComponentModel.ReadOnly(False)> _
   <System.ComponentModel.Bindable(False)> _
   <System.ComponentModel.DefaultValue("True")> _
   <System.ComponentModel.DesignOnly(False)> _
   <System.ComponentModel.DisplayName("Use Scale")> _
   <System.ComponentModel.Description("Allow the scale text to be visible")> _
    Public Property ShowScale() As Boolean
        Get

            Return m_ShowScale

        End Get

        Set(ByVal Value As Boolean)

            ' This only stores the flag. The caption text changes only when UpdateScaleCaption
            ' runs.
            m_ShowScale = Value

        End Set

    End Property

    ''' -----------------------------------------------------------------------------------
    ''' <summary>
    '''   Behavior property used to scale the image.
    ''' </summary>
    ''' -----------------------------------------------------------------------------------

    'when this is greater than 0, text such as  1/8" = 0  1/8" = 13 ft. will be displayed.
    Private m_ScaleFromText As String = "1" 'when 1 is chosen as scale 1/8" = 1'
    Private m_ScaleFrom As Single = 1

    'when defining a scale this is the number of feet that 1/8 in represents.

    Private m_ScaleText As String = ""
    Friend m_ClosestScaleMatch As Single = -1

    ''' <summary>
    ''' This is the width at the last scale set or load, and it is the ruler's baseline.
    ''' </summary>
    Private m_LastWidth As Single = 0
    Private m_IsResized As Boolean = False
    Private m_ErrorText As String = ""

    ''' <summary>
    ''' This multiplies the 96 px per inch in the scale formulas; it is 1 in this class.
    ''' </summary>
    Private internalFactor As Single = 1

    <System.ComponentModel.Category("Content")> _
    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.ReadOnly(False)> _
    <System.ComponentModel.Bindable(False)> _
    <System.ComponentModel.DefaultValue("True")> _
    <System.ComponentModel.DesignOnly(False)> _
    <System.ComponentModel.DisplayName("Scale To")> _
    <System.ComponentModel.Description("Specify the scale to value")> _
    Public Property ScaleTo() As Single
        Get
            ' Millimetre surfaces report the stored feet times 25.4, rounded; for example, 8 reads
            ' as 203.
            If Me.DesignSurface.Surface.UnitOfMeasure = Enums.UOMs.Millimeters Then
                Return CSng(Math.Round(Me.m_ScaleTo * 25.4, 0))
            Else
                Return Me.m_ScaleTo
            End If
        End Get
        Set(value As Single)
            'the scale must be greater than zero
            If value > 0 Then
                ' Values of zero or below are ignored.
                Me.SetScaleTo(value)
            End If


        End Set
    End Property

    Public Sub SetScaleTo(ByVal scaleInFeet As Single)
        If scaleInFeet > 0 Then
            m_ScaleToNoZoom = scaleInFeet
            Dim actualSize As Single = Me.actualSizeInInches
            ' This is the paper size at 1 inch per scaleInFeet feet, times 96 px per inch. For
            ' example, 192 in at 8 ft gives 2 in, which is 192 px.
            Dim newWidth As Single = ((actualSize / (scaleInFeet * 12.0!)) * (96 * internalFactor))

            If CropData.isCropped Then
                Me.Width = newWidth * (Me.CropData.rect.Width / Me.CropData.InitialWidth)
                ' The width ends as the crop width scaled by the whole image's factor. For
                ' example, image 1000 px, newWidth 500 and crop 400 give 200. This path needs
                ' Image.
                Dim ratiox As Single = newWidth / Me.Image.Width
                Me.Width = Me.CropData.rect.Width * ratiox
            Else
                Me.Width = newWidth
            End If


            ' DrawScalingRuler measures against this width.
            m_LastWidth = Me.m_Width
        End If

        ' A zero scale hides the scale. A negative value resizes nothing and leaves the scale
        ' shown.
        m_ScaleTo = scaleInFeet
        m_ShowScale = (Not Me.m_ScaleTo = 0.0)
        UpdateScaleCaption()

    End Sub

    Public Sub SetScaleTo2(ByVal scaleInFeet As Single)
        If scaleInFeet > 0 Then
            m_ScaleToNoZoom = scaleInFeet
            Dim actualSize As Single = Me.actualSizeInInches

            Dim ratio As Single = Me.m_Width / Me.Image.Width
            Dim newWidth As Single = ((actualSize / (scaleInFeet * 12.0!)) * (96 * internalFactor))

            Dim scaleFactor As Single = Me.CropData.ScaleFactor


            If CropData.isCropped Then
                ' Here the crop share comes from InitialWidth. For example, newWidth 500, crop 400
                ' and InitialWidth 1000 give 200.
                Me.Width = newWidth * (Me.CropData.rect.Width / Me.CropData.InitialWidth)
            Else
                Me.Width = newWidth
            End If


            m_LastWidth = Me.m_Width
        End If

        m_ScaleTo = scaleInFeet
        m_ShowScale = (Not Me.m_ScaleTo = 0.0)
        UpdateScaleCaption()

    End Sub

    Public Sub UpdateScaleCaption()

        Dim ScaleUnits As String = """"
        Dim UnitOfMeasure As String = "ft"

        'if scale is used
        If m_ShowScale Then
            If Me.DesignSurface.Surface.UnitOfMeasure = Enums.UOMs.Millimeters Then
                ScaleUnits = ""
                UnitOfMeasure = ""
                ' The leading line break puts the scale on the line below the caption text it is
                ' appended to. This gives, for example, Scale: 1 : 203 in millimetres or Scale: 1"
                ' = 8ft otherwise.
                m_ScaleText = vbCrLf & String.Format("Scale: {0}" & ScaleUnits & " : {1}" & UnitOfMeasure, _
                              m_ScaleFromText, _
                              Math.Round(m_ScaleToNoZoom * 25.4, 0))
            Else
                m_ScaleText = vbCrLf & String.Format("Scale: {0}" & ScaleUnits & " = {1}" & UnitOfMeasure, _
                       m_ScaleFromText, _
                              Math.Round(m_ScaleToNoZoom, 0))
            End If
        Else
            m_ScaleText = ""
        End If
    End Sub


    Public Overrides Sub FromXMLNode(ByVal xmlNode As System.Xml.XmlNode, ByVal xU As CYRINO.GraphicObjects.Utility.FromXMLUtility) Implements IGraphicObject.FromXMLNode

        ' These four attributes are required; a missing one throws out of FromXMLNode.
        Me.FieldName = xmlNode.Attributes("fieldname").Value
        Me.DataSource = xmlNode.Attributes("datasource").Value
        Me.Id = xU.GetInteger(xmlNode.Attributes("id").Value)
        ' An id of 0, which template saves write, gets a fresh id so that copies never share one.
        If Me.Id = 0 Then
            Me.Id = CreateNewId()
        End If
        Me.Locked = xU.GetBoolean(xmlNode.Attributes("lock").Value)
        ' The ratio is read before the size so that SetSize derives the height from it. A stored 0
        ' becomes 1.
        Me.AspectRatio = CSng(xU.GetElementValue("aspectratio", xmlNode))
        Me.SetPosition(xU.GetPoint(xU.GetElementValue("location", xmlNode)))
        Me.SetSize(xU.GetSize(xU.GetElementValue("size", xmlNode)))
        Me.TextFont = xU.GetFont(xU.GetElementValue("textfont", xmlNode))
        Me.TextColor = xU.GetRGB(xU.GetElementValue("textcolor", xmlNode))
        Me.TextAlign = xU.GetInteger(xU.GetElementValue("textalign", xmlNode))
        Me.Text = xU.GetElementValue("text", xmlNode)
        Me.BorderStyle = xU.GetInteger(xU.GetElementValue("borderstyle", xmlNode))
        Me.BorderColor = xU.GetRGB(xU.GetElementValue("bordercolor", xmlNode))
        ' This is read after SetSize, so SetSize used the lock value the object already had (True
        ' for a new object).
        Me.LockAspectRatio = xU.GetBoolean(xU.GetElementValue("lockaspect", xmlNode))

        ' A failure here keeps every scale field read before it and leaves the rest at their
        ' current values.
        Try
            m_ShowScale = xU.GetBoolean(xU.GetElementValue("showscale", xmlNode))
            m_ScaleFrom = CSng(xU.GetElementValue("scalefrom", xmlNode))
            m_ScaleTo = CSng(xU.GetElementValue("scaleto", xmlNode))
            Me.actualSizeInInches = CSng(xU.GetElementValue("actualsize", xmlNode))
            m_ScaleToNoZoom = m_ScaleTo
            m_ScaleFromText = SurfaceHelper.GetFraction(m_ScaleFrom)
        Catch ex As Exception

        End Try

        ' load it
        Try

            ' Both element names are accepted; ToXMLNode writes "croprectangle".
            Try
                Me.CropData.rect = xU.GetRectangle(xU.GetElementValue("croprect", xmlNode))
            Catch ex As Exception
                Me.CropData.rect = xU.GetRectangle(xU.GetElementValue("croprectangle", xmlNode))
            End Try
            Me.CropData.InitialWidth = xU.GetSingle(xU.GetElementValue("cropinitialwidth", xmlNode))
            Me.CropData.ParentID = xU.GetSingle(xU.GetElementValue("cropparentid", xmlNode))
            ' isCropped is not stored in the file. It is derived, and is true only when both the
            ' crop width and the initial width are positive.
            Me.CropData.isCropped = (Me.CropData.rect.Width > 0) AndAlso (Me.CropData.InitialWidth > 0)

            ' This sits in the same Try as the crop fields, so a crop read failure also skips
            ' AltDataSource.
            Me.AltDataSource = xmlNode.Attributes("altdatasource").Value

        Catch ex As Exception

        End Try

        ' update captions here
        UpdateScaleCaption()

        Me.m_ImageRef = xU.GetElementValue("image", xmlNode)
        ' "xml" marks an image embedded in imagexml, as template saves write it. Such an image has
        ' no file reference.
        If Me.m_ImageRef = "xml" Then
            ' if image was embedded
            Me.ImageRef = ""

            Me.Image = xU.GetImage(xU.GetElementValue("imagexml", xmlNode))
        Else

            ' get default file name to display
            Dim fileName As String = ""
            Try
                ' A non-empty DataSource always wins over ImageRef. An ImageRef that already
                ' contains the working directory is used as a full path.
                If Me.DataSource = "" Then

                    ' if datasource is empty, then use the images specified in the ImageRef
                    If Me.m_ImageRef.Contains(Me.DesignSurface.WorkingDirectory) Then
                        fileName = m_ImageRef
                    Else
                        ' add the working directory path
                        fileName = Me.DesignSurface.WorkingDirectory & Me.m_ImageRef
                    End If
                Else
                    ' if data source exists, then use it
                    fileName = Me.DesignSurface.WorkingDirectory & Me.DataSource

                End If

            Catch ex As Exception
            End Try

            ' file does not exist in the working folder
            If Not System.IO.File.Exists(fileName) AndAlso System.IO.File.Exists(Me.DesignSurface.WorkingDirectory & "views.xml") Then
                ' look for the same file name in the views folder
                Dim XMLdocView As New Xml.XmlDocument
                Dim viewFileName As String = System.IO.Path.GetFileName(fileName).ToLower

                Dim viewsDir As String = Me.DesignSurface.WorkingDirectory & "views\"

                ' Without views.xml there is nothing to look up. When it exists it must have a
                ' /views root, or FromXMLNode throws.
                XMLdocView.Load(Me.DesignSurface.WorkingDirectory & "views.xml")

                Dim XMLnodeViews As Xml.XmlNode = XMLdocView.SelectSingleNode("/views")

                For Each xmlNodeItem As Xml.XmlNode In XMLnodeViews.ChildNodes
                    ' Every view entry needs a filename attribute. A missing filename2017 only
                    ' skips that entry.
                    Dim viewName As String = xmlNodeItem.Attributes("filename").InnerText
                    Try
                        Dim tempView As String = xmlNodeItem.Attributes("filename2017").InnerText.ToLower

                        ' The loop does not stop, so the last matching entry wins.
                        If viewFileName.Contains(tempView) Then
                            fileName = Me.DesignSurface.WorkingDirectory & "views\" & viewName
                        End If
                    Catch ex As Exception

                    End Try

                Next
            End If


            ' Bitmap load failures are silent. The image then stays Nothing and the placeholder
            ' text is drawn.
            Me.SetImageFromFile(fileName, False)

        End If

        If Not Me.m_Image Is Nothing Then
            ' The crop is rebuilt from the original image whenever the saved rectangle is over 1
            ' px, whatever isCropped says. The height then follows the crop's ratio; for example,
            ' a 400x300 crop at width 200 gives a height of 150.
            If Me.CropData.rect.Width > 1 AndAlso _
               Me.CropData.rect.Height > 1 Then

                Dim cropX As Single = Me.CropData.rect.X
                Dim cropY As Single = Me.CropData.rect.Y
                Dim cropWidth As Single = Me.CropData.rect.Width
                Dim cropHeight As Single = Me.CropData.rect.Height

                '  generate cropped image pixel array
                Dim clipped As Bitmap
                ' create a bitmap to store the resulting image
                clipped = New Bitmap(CInt(cropWidth), _
                                     CInt(cropHeight))
                Dim g As Graphics = Graphics.FromImage(clipped)
                ' take the part we want
                g.DrawImage(Me.Image, _
                            New Rectangle(0, 0, _
                                          CInt(cropWidth), _
                                          CInt(cropHeight)), _
                            cropX, _
                            cropY, _
                            cropWidth, _
                            cropHeight, _
                            GraphicsUnit.Pixel)

                ' cleanup
                g.Dispose()

                ' store the cropped image
                Me.CropImage = clipped

                ' update the scale factor
                m_Ratio = CropData.rect.Width / CropData.rect.Height

                'update the height and width ratio
                m_Height = (Me.Width / Me.m_Ratio)

                ' update the thumbnail
                ' this loads the resized cropped sub image
                Me.UpdateImageView(True)
            End If
        End If

        ' This width is the baseline that DrawScalingRuler measures ruler lengths against.
        m_LastWidth = Me.m_Width

    End Sub

    ''' ----------------------------------------------------------------------
    ''' <summary>
    '''   Create XML node.
    ''' </summary>
    ''' --------------------------------------------------------------
    Public Overrides Function ToXMLNode(ByVal xmlDocument As System.Xml.XmlDocument, ByVal xU As CYRINO.GraphicObjects.Utility.ToXMLUtility, ByVal Mode As Enums.XMLSaveModes) As System.Xml.XmlNode Implements IGraphicObject.ToXMLNode

        ' The element name is the lower-case type name.
        Dim xmlNode As System.Xml.XmlElement = xmlDocument.CreateElement(Me.TypeName.ToLower)

        ' each object has an id
        xU.AddAttribute(xmlNode, "datasource", Me.DataSource)
        xU.AddAttribute(xmlNode, "altdatasource", Me.AltDataSource)
        xU.AddAttribute(xmlNode, "fieldname", Me.FieldName)
        Dim saveId As Integer = CInt(Me.Id)
        If Mode = Enums.XMLSaveModes.Template Then
            ' Id 0 makes FromXMLNode assign a new id.
            saveId = 0  ' reset id for new records
        End If
        xU.AddAttribute(xmlNode, "id", saveId)
        xU.AddAttribute(xmlNode, "lock", xU.FromBoolean(Me.Locked))

        ' location
        xU.AddChildNode(xmlNode, "location", xU.FromPoint(Me.GetPosition))

        ' size
        xU.AddChildNode(xmlNode, "size", xU.FromSize(Me.GetSize))

        ' text font
        xU.AddChildNode(xmlNode, "textfont", xU.FromFont(Me.TextFont))

        ' text color
        xU.AddChildNode(xmlNode, "textcolor", xU.FromRGBColor(Me.TextColor))

        ' test align
        xU.AddChildNode(xmlNode, "textalign", CStr(Me.TextAlign))

        ' text
        xU.AddChildNode(xmlNode, "text", Me.Text)

        ' border style
        xU.AddChildNode(xmlNode, "borderstyle", CStr(Me.BorderStyle))

        ' border color
        xU.AddChildNode(xmlNode, "bordercolor", xU.FromRGBColor(Me.BorderColor))

        ' aspect ratio
        xU.AddChildNode(xmlNode, "aspectratio", AspectRatio)

        ' lock aspect
        xU.AddChildNode(xmlNode, "lockaspect", xU.FromBoolean(Me.LockAspectRatio))

        ' crop rectangle
        xU.AddChildNode(xmlNode, "croprectangle", xU.FromRectangle(Me.CropData.rect))
        xU.AddChildNode(xmlNode, "cropparentid", xU.FromSingle(Me.CropData.ParentID))
        xU.AddChildNode(xmlNode, "cropinitialwidth", xU.FromSingle(Me.CropData.InitialWidth))

        ' scale
        xU.AddChildNode(xmlNode, "showscale", xU.FromBoolean(Me.m_ShowScale))
        xU.AddChildNode(xmlNode, "scalefrom", xU.FromSingle(Me.m_ScaleFrom))
        ' This is read back into both m_ScaleTo and m_ScaleToNoZoom.
        xU.AddChildNode(xmlNode, "scaleto", xU.FromSingle(Me.m_ScaleToNoZoom))

        xU.AddChildNode(xmlNode, "actualsize", xU.FromSingle(Me.actualSizeInInches))

        If Mode = Enums.XMLSaveModes.Template Then

            ' Templates embed the image and write no file reference.
            xU.AddChildNode(xmlNode, "image", "xml")


            xU.AddImageChildNode(xmlNode, "imagexml", Me.m_Image, False)

        Else

            ' image reference
            ' gets the image reference saved as-is in the template file for referencing.,
            '   - do not add a path to the file at the start -- keep it this way for legacy sake
            ' if data source exists
            '     - reference the data source 
            '     - save the file in the working folder/images subfolder if reference is empty
            Dim addToImagesFolder As Boolean = False    ' indicates copy the file to the images folder

            ' if imageref is empty, build the reference name
            ' Create an image file name.
            If Me.ImageRef = "" Then
                ' use file name and place in images folder
                Me.ImageRef = "images\Image_" & Me.Id & ".png"
                ' The ImageRef set above stays on the object after saving.
                addToImagesFolder = True
            End If

            ' if file is inside the images folder
            If Me.ImageRef.ToLower.Contains("images\") Then
                ' Any reference containing "images\" in any case counts as the images folder.
                addToImagesFolder = True
            End If

            ' validate the file exists if imagesource existis
            ' validate the file exists in the working folder. 
            If Me.DataSource = "" Then
                ' if exists, then save it
                If addToImagesFolder And Mode = Enums.XMLSaveModes.Full Then
                    ' if file does not exist, then add it to the images folder
                    If Not IO.File.Exists(Me.DesignSurface.WorkingDirectory & Me.ImageRef) Then
                        ' Only Full mode writes the file, and an existing file of that name is
                        ' left as is.
                        xU.SaveImageFromRefName(Me.m_Image, Me.ImageRef, Me.DesignSurface.WorkingDirectory)
                    End If
                End If
                ' With DataSource set, no image element is written, and FromXMLNode then uses
                ' DataSource.
                xU.AddChildNode(xmlNode, "image", Me.ImageRef)
            End If

        End If

        Return xmlNode

    End Function

    ''' <exclude />
    Public Sub DrawScalingRuler(ByVal g As Graphics)


        ' calculate and show on every draw

        Dim ImageWidth As Single = 0

        If Me.Image.Width > Me.Image.Height Then
            ImageWidth = Me.Image.Width
        Else
            ImageWidth = Me.Image.Height
        End If

        ' The Editor must already exist here, which IsSelected and ShowEditor ensure. This cast
        ' sits outside the Try, so if Editor is Nothing the error reaches Draw's caller.
        CType(Me.Editor, Editors.ImageGraphicEditor).EditMode = Editors.ImageGraphicEditor.EditModes.MouseScale

        ' build font
        Dim fontSizeF As Single = 12 * (1 / Me.DesignSurface.Zoom)
        ' The font is 12 divided by zoom so that it stays about 12 screen pixels. For example,
        ' zoom 2 gives 6.
        Dim fontSize As Integer = CInt(fontSizeF)

        Dim ScaleFont As New Font("Verdana", CSng(fontSize), FontStyle.Bold, GraphicsUnit.Pixel)

        Dim ScaleFontBold As Font = ScaleFont


        Dim strFmt As New StringFormat
        strFmt.Alignment = StringAlignment.Center
        strFmt.LineAlignment = StringAlignment.Center

        Dim backColor As Color = Me.DesignSurface.DrawingHelper.GetSelectionColor(CYRINO.DesignSurface.Drawing.DrawGDIHelper.colorTypes.Focused)

        ' get text to render
        Dim ScaleUnits As String = """"
        Dim UnitOfMeasure As String = "ft"
        If Me.DesignSurface.Surface.UnitOfMeasure = Enums.UOMs.Millimeters Then
            ScaleUnits = ""
            UnitOfMeasure = ""
        End If
        Dim scaleText As String = "Scale: " & Me.m_ScaleFromText & ScaleUnits & " = "

        Dim txtColor As Color = Color.DarkRed
        Dim sz As SizeF = g.MeasureString(scaleText, ScaleFont, New Point(0, 0), strFmt)

        Dim bRect As New Rectangle(CInt(Me.X + 1), CInt(Me.Y - (sz.Height + 8)), CInt(sz.Width + 10), CInt(sz.Height + 4))

        Me.DesignSurface.DrawingHelper.DrawRoundedRectangle(g, bRect, txtColor, 1, txtColor, txtColor)
        g.DrawString(scaleText, ScaleFont, Brushes.White, bRect, strFmt)

        Try

            ' Let T denote the total length
            ' d denote the length that represents 1 ft, i.e. the desired scale
            ' D denote the length displayed by the design surface.

            ' A picture displayed by design surface with actual length L and width resized to a percentage D/L% 
            ' has the actual width T, i.e., D/L*T.
            ' then legth d corresponds to d/T*D/L*T=d/L*D


            ' Apply the formula we get x, so that x displayed by the design surface
            ' marks the scale d. Since d=r.  
            ' So when x = d/L*D corresponds to 1 ft length.


            ' For an 18" image scaled to 50% of the original size the following Archtectural Scale 
            ' values are correct: 3/8", 3/4" ... 
            ' however, for an 18" image scaled to 30% of the original size, then the following scale
            ' values are correct: 5/8", 7/8, 1 1/8, 1 3/8 ...

            ' get archnicak scale to values
            Dim ArchitecturalScaleToValues() As String = Me.DesignSurface.Surface.GetArchScaleToValues()

            ' private variables
            Dim len1 As Single = 0
            Dim len2 As Single = 0
            Dim rulerHeight As Single = ScaleFont.Height + 4
            Dim rulerWidth As Single = Me.m_Width
            Dim scaleRect As Rectangle = New Rectangle(CInt(Me.X - 1), CInt(Me.Y - (rulerHeight + 3)), CInt(Me.m_Width), CInt(rulerHeight))

            Dim haveClosestScaleMatch As Boolean = False

            ' A picture displayed by design surface with actual length L and width resized 
            ' to a percentage D/L% has the actual width T, i.e., D/L*T. 
            ' then scale length d corresponds to d/T*D/L*T=d/L*D
            Dim k As Single = Me.DesignSurface.Surface.GetScaleToPixel_H(Me.m_ScaleFrom)
            ' T is the image's longer side per inch of displayed width at 96 px per inch. For
            ' example, a 1200 px side shown 600 px wide gives 1200 / 6.25 = 192.
            Dim T As Single = ImageWidth / (rulerWidth / (96 * 1))
            Dim l As Single = m_ScaleToNoZoom
            If Me.DesignSurface.Surface.UnitOfMeasure = Enums.UOMs.Millimeters Then
                T *= 25.4
                l *= 25.4
            End If

            Dim ai As Integer = 0
            ' The entries are walked from the last to the first. The walk stops at the first entry
            ' whose ruler length is wider than the object.
            For ai = ArchitecturalScaleToValues.Length - 1 To 0 Step -1

                Dim lastScale As Single = m_LastWidth

                ' This is the ruler length for the entry. For example, 8 ft at entry "16" with
                ' m_LastWidth 600 gives 8 / 16 * 600 = 300.
                len1 = CSng(l / CDbl(ArchitecturalScaleToValues(ai)) * lastScale)

                ' determine if the ruler length will fit in the original image window
                If Me.CropData.isCropped Then
                    ' This reduces to the crop rectangle width. If m_LastWidth is 0 the result is
                    ' NaN, and then no value passes the width test.
                    lastScale = Me.CropData.rect.Width / m_LastWidth * m_LastWidth
                    len1 = CSng(l / CDbl(ArchitecturalScaleToValues(ai)) * lastScale)
                End If

                If len1 > scaleRect.Width Then
                    ' A match needs a following entry. When the first pass (the last entry)
                    ' already exceeds the width, ai + 1 is out of range, and the Catch turns that
                    ' into the illustration error.
                    Dim int_FinalNotSet As Integer = ai + 1
                    Dim int_CurrentNotSet As Integer = ai


                    ' the scaled lines marked in the image
                    Dim dist_nextScale As Single = CSng(CDbl(ArchitecturalScaleToValues(ai + 1)) - T)  ' the distance to the next scale 
                    Dim dist_currentScale As Single = CSng(T - CDbl(ArchitecturalScaleToValues(ai))) ' the distance to the current scale
                    Dim factor_currentScale As Single
                    Dim factor_nextScale As Single
                    Dim factor_average As Single
                    factor_currentScale = 1
                    factor_nextScale = CSng(CDbl(ArchitecturalScaleToValues(ai + 1)) / CDbl(ArchitecturalScaleToValues(ai)))
                    factor_average = factor_currentScale + (factor_nextScale - factor_currentScale) / 2

                    Dim len1CurrentScale As Single = CSng(T / CDbl(ArchitecturalScaleToValues(ai)))

                    ' the project displayed in the design surface
                    Dim len1Average As Single
                    ' This is the midpoint between the previous and current ruler lengths, for
                    ' example 200 and 400 give 300. The current entry is chosen when the ruler is
                    ' wider than that midpoint, otherwise the next entry is chosen.
                    len1Average = len2 + (len1 - len2) / 2 ' the length of the average scale

                    ' set closest scale match
                    If rulerWidth > len1Average Then
                        ' display the same scale if it fits
                        m_ClosestScaleMatch = CSng(ArchitecturalScaleToValues(int_CurrentNotSet))
                        ' The fonts are swapped so that the chosen entry's label is the one drawn
                        ' bold.
                        ScaleFont = New Font("Verdana", CSng(fontSize), FontStyle.Regular, GraphicsUnit.Pixel)
                        ScaleFontBold = New Font("Verdana", CSng(fontSize), FontStyle.Bold, GraphicsUnit.Pixel)
                    Else
                        ' use the next scale
                        m_ClosestScaleMatch = CSng(ArchitecturalScaleToValues(int_FinalNotSet))
                        ScaleFont = New Font("Verdana", CSng(fontSize), FontStyle.Bold, GraphicsUnit.Pixel)
                        ScaleFontBold = New Font("Verdana", CSng(fontSize), FontStyle.Regular, GraphicsUnit.Pixel)
                    End If

                    'DRAW BLOCK, TEXT, AND GRIDLINE ONLY for first scale.
                    scaleText = ArchitecturalScaleToValues(int_FinalNotSet) & UnitOfMeasure
                    sz = g.MeasureString(scaleText, New Font("Verdana", CSng(fontSize), FontStyle.Regular, GraphicsUnit.Pixel), New Point(0, 0), strFmt)
                    sz.Width = sz.Width + 16
                    ' The first label is centred on len2 (the previous pass) and the second label
                    ' on len1 (this pass).
                    bRect = New Rectangle(CInt(Me.X + len2 - sz.Width / 2 - 4), CInt(Me.Y + 2), CInt(sz.Width + 10), CInt(sz.Height + 4))

                    Me.DesignSurface.DrawingHelper.DrawRoundedRectangle(g, bRect, txtColor, 1, txtColor, txtColor)
                    g.DrawString(scaleText, ScaleFont, Brushes.White, bRect, strFmt)

                    'DRAW BLOCK, TEXT, AND GRIDLINE ONLY for second scale.
                    scaleText = ArchitecturalScaleToValues(int_CurrentNotSet) & UnitOfMeasure
                    sz = g.MeasureString(scaleText, New Font("Verdana", CSng(fontSize), FontStyle.Regular, GraphicsUnit.Pixel), New Point(0, 0), strFmt)
                    sz.Width = sz.Width + 16

                    bRect = New Rectangle(CInt(Me.X + len1 - sz.Width / 2 - 4), CInt(Me.Y + 1), CInt(sz.Width + 10), CInt(sz.Height + 4))

                    Me.DesignSurface.DrawingHelper.DrawRoundedRectangle(g, bRect, txtColor, 1, txtColor, txtColor)
                    g.DrawString(scaleText, ScaleFontBold, Brushes.White, bRect, strFmt)

                    haveClosestScaleMatch = True

                End If

                '  breaks on the first pass, if the first resolution is satisfacoty
                If haveClosestScaleMatch Then
                    Exit For
                Else
                    ' len2 carries this pass's length into the next pass as the shorter neighbour.
                    len2 = len1
                End If

            Next

            Dim selPen As Pen = Me.DesignSurface.DrawingHelper.SelectionPen(Me.DesignSurface.DrawingHelper.GetSelectionColor(CYRINO.DesignSurface.Drawing.DrawGDIHelper.colorTypes.Focused), 1, 2)
            Dim bluePen As Pen = New Pen(Me.DesignSurface.DrawingHelper.GetSelectionColor(CYRINO.DesignSurface.Drawing.DrawGDIHelper.colorTypes.Focused), 2)

            ' draw the bounding box 
            g.DrawLine(selPen, Me.X - 1, Me.Y - 2, Me.X + len1 + 1, Me.Y - 2)
            ' The ticks mark len1 and len2. When no entry matched, they show the lengths from the
            ' final pass.
            g.DrawLine(bluePen, Me.X + len1 + 1, Me.Y - 3, Me.X + len1 + 1, Me.Y + 2)
            g.DrawLine(bluePen, Me.X + len2 + 1, Me.Y - 3, Me.X + len2 + 1, Me.Y + 2)

            scaleText = Me.m_Width & ", " & scaleRect.Width & ", " & len1 & ", " & ai
            bRect = New Rectangle(CInt(Me.X - 100), CInt(Me.Y - 100), CInt(sz.Width + 10), CInt(sz.Height + 24))

        Catch ex As Exception
            ' Draw shows this text until the next rebuild clears it.
            m_ErrorText = "Illustration error: " & ex.Message & vbCrLf & "Source: DrawScalingRuler()"
        End Try

        Me.IsResizing = True

    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''   Crop settings of the image.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public m_CropData As CYRINO.DesignSurface.Drawing.Common.cropData = New CYRINO.DesignSurface.Drawing.Common.cropData

    <System.ComponentModel.Category("")> _
    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.ReadOnly(False)> _
    <System.ComponentModel.Bindable(False)> _
    <System.ComponentModel.DefaultValue("True")> _
    <System.ComponentModel.DesignOnly(False)> _
    <System.ComponentModel.DisplayName("")> _
    <System.ComponentModel.Description("")> _
    Public Overridable Property CropData() As CYRINO.DesignSurface.Drawing.Common.cropData
        Get
            Return m_CropData
        End Get
        Set(ByVal Value As CYRINO.DesignSurface.Drawing.Common.cropData)
            m_CropData = Value
            ' DrawData keeps the same cropData object as this property.
            Me.DrawData.CropData = Value
        End Set
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''   Crops the image to the specified rectangle.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Sub SetCropData(ByVal IsCropped As Boolean, ByVal Rect As Rectangle, ByVal LassodRect As Rectangle)
        Dim newCropData As New CYRINO.DesignSurface.Drawing.Common.cropData
        newCropData.isCropped = IsCropped
        newCropData.rect = Rect
        ' InitialWidth here is the object's display width, whereas the Image setter stores the
        ' image's pixel width.
        newCropData.InitialWidth = Me.Width
        newCropData.ScaleFactor = 1
        Me.CropData = newCropData
        Me.LockAspectRatio = True

        ' take the part we want
        Dim clipped As New Bitmap(Rect.Width, Rect.Height)
        ' A zero width or height makes the Bitmap constructor throw.
        Dim gI As Graphics = Graphics.FromImage(clipped)
        ' Once a crop exists, Rect is cut from CropImage, so it is in the crop's coordinates.
        If Me.CropImage Is Nothing Then
            gI.DrawImage(Me.Image, New Rectangle(0, 0, Rect.Width, Rect.Height), Rect.X, Rect.Y, Rect.Width, Rect.Height, GraphicsUnit.Pixel)
        Else
            gI.DrawImage(Me.CropImage, New Rectangle(0, 0, Rect.Width, Rect.Height), Rect.X, Rect.Y, Rect.Width, Rect.Height, GraphicsUnit.Pixel)
        End If
        gI.Dispose()

        ' store the cropped image
        Me.CropImage = clipped

        Dim lassoScale As Single = Me.m_Width / LassodRect.Width
        m_Ratio = LassodRect.Width / LassodRect.Height
        Dim wasShowingScale As Boolean = m_ShowScale

        ' scaleX is display pixels per image pixel. For example, an object 600 wide showing a 1200
        ' px image gives 0.5.
        Dim scaleX As Single = Me.m_Width / Me.Image.Width
        Dim scaleY As Single = Me.m_Height / Me.Image.Height
        ' Both sides use scaleX, so a 400x300 crop becomes 200x150. These fields bypass the
        ' minimum and the thumbnail refresh.
        m_Width = Rect.Width * scaleX
        m_Height = Rect.Height * scaleX
        m_Ratio = m_Image.Width / m_Image.Height
        ' The final ratio comes from the crop rectangle; for example, 400x300 gives 1.333.
        m_Ratio = Me.CropData.rect.Width / Me.CropData.rect.Height
        ' Shifting by the crop offset keeps the kept region where it was on screen. For example, a
        ' Rect.X of 100 at 0.5 moves X by 50.
        m_X = Rect.X * scaleX + m_X
        m_Y = Rect.Y * scaleY + m_Y

        ' redraw
        InvalidateObject()
    End Sub

End Class
End Namespace
