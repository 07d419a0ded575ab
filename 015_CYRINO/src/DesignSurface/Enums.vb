Namespace DesignSurface
    ''' <summary>
    ''' What a StatusUpdate event reports.
    ''' </summary>
    Public Enum StatusUpdateType
        Done
        Selecting
        NewObjectsLocated
        ContextMenuPopup
        SurfaceZoomChanged
        ZoomCommandChanged
        FileLoaded
        FileSaved
        ChangedInitialDir
        ObjectDeleted
        CancelAll
        Undo_StartPoint
        Undo_SavePoint
        Undo_CommitPoint
        ZoomHistoryClear
        ZoomChangedFinished
        ZoomChange
        ZoomWindow
        StartUpBegin
        StartUpFinished
        IsDirty
        MessageDetail
        MessageMain
        EditProjectProps
        FileBrowseDir
        SelectTemplateTool
        UpdateThumbPreview
        CancelToolEdit
        AddNewItem
        Undo_PrepareUndoPoint = Undo_StartPoint
        Undo_SaveUndoPoint = Undo_SavePoint
        MouseRightButtonDown = ContextMenuPopup
    End Enum

    Namespace Drawing
        ''' <summary>Pen kinds for DrawGDIHelper.SelectionPen; the value is the pen width.</summary>
        Public Enum SelectionPenTypes
            ResizeRectangle = 1
            DragRectangle = 2
        End Enum
        ''' <summary>Selection frame states; the value is the frame offset.</summary>
        Public Enum selState
            Normal = 0
        End Enum
    End Namespace

    Partial Class DesignSurface
        ''' <summary>
        ''' Drag kinds that callers compare with DragType (a GripTypes value).
        ''' </summary>
        Public Enum DragTypes
            Zoom = GraphicObjects.Enums.GripTypes.ZoomRectangle
        End Enum
    End Class
End Namespace

Namespace GraphicObjects
    ''' <summary>Drag kinds that editors compare with DesignSurface.DragType (a GripTypes value).</summary>
    Public Enum DragTypes
        None = Enums.GripTypes.None
    End Enum

    <Serializable()> Partial Class PanelObject
        ''' <summary>
        ''' How the panel sizes its stacked items: Auto (also named Automatic) fits them to their
        ''' content, Stretch makes the last one fill the panel, Percentage sizes them by share.
        ''' </summary>
        Public Enum SizeModes
            Auto = 0
            Automatic = 0
            Stretch = 1
            Percentage = 2
        End Enum
    End Class
End Namespace
