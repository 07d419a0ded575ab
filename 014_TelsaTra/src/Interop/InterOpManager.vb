' Exposes a set of image, product-file, location and logging operations to COM callers by
' forwarding each call unchanged to one private instance of the root-namespace
' TelsaTra.InterOpManager form class. The constructor creates that inner instance, and every
' public member casts the stored field back to the inner type and returns its result, so this
' class keeps no state of its own. ByRef arguments are handed straight through, so any value the
' inner method writes into them reaches the COM caller. If the inner instance keeps state between
' calls, that state belongs to this one wrapper object, so related calls must use the same
' wrapper.
Imports System.Runtime.InteropServices

Namespace Interop
''' <summary>
''' AutoDual builds the COM interface from the public members in the order they are declared here,
''' so adding, removing or reordering members changes the layout that early-bound COM clients
''' compiled against. The fixed Guid keeps the class identity stable across builds.
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual)>
<Guid("211747A7-A5AA-4376-B86F-7E8F7B833C24")>
<ComVisible(True)>
Public Class InterOpManager

    ''' <summary>
    ''' Typed only as Form, so each member has to cast it back to the inner type. It is private and
    ''' assigned only in the constructor, so it always holds the instance created there and the
    ''' casts cannot fail.
    ''' </summary>
    Private FormInstance As System.Windows.Forms.Form

    Public Sub New()
        ' The Global prefix is required because, inside Namespace Interop, a bare InterOpManager
        ' would resolve to this wrapper class rather than to the form class it wraps.
        FormInstance = New Global.TelsaTra.InterOpManager()
    End Sub

    ''' <summary>
    ''' DebuggerStepThrough makes the debugger step over this thin forwarder and go straight into
    ''' the inner method.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> Public Sub SetDirectoryLocations(ByVal programDataDir As String)
        CType(FormInstance, Global.TelsaTra.InterOpManager).SetDirectoryLocations(programDataDir)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Public Overridable Function InitializeDialogs() As Boolean
        Return CType(FormInstance, Global.TelsaTra.InterOpManager).InitializeDialogs()
    End Function

    <System.Diagnostics.DebuggerStepThrough()> Public Overridable Sub CheckForProductUpdates(ByVal Silent As Boolean)
        CType(FormInstance, Global.TelsaTra.InterOpManager).CheckForProductUpdates(Silent)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Public Overridable Sub CheckForProductUpdatesWithProdDir(ByVal Silent As Boolean, ByVal ProgramDataPath As String)
        CType(FormInstance, Global.TelsaTra.InterOpManager).CheckForProductUpdatesWithProdDir(Silent, ProgramDataPath)
    End Sub


    ''' <summary>
    ''' OriginallySelectedFile and PDFPageNumber are passed ByRef to the inner call, so whatever the
    ''' inner method assigns to them becomes visible to the COM caller after the call returns.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> Public Overridable Function GetBMPFromImageDialog(ByVal ImageFileName As String, ByVal InitialBrowseDir As String, ByVal WinHandle As IntPtr, ByVal FileTypeString As String, ByVal PDFResolution As Integer, ByRef OriginallySelectedFile As String, ByRef PDFPageNumber As Integer) As String
        Return CType(FormInstance, Global.TelsaTra.InterOpManager).GetBMPFromImageDialog(ImageFileName, InitialBrowseDir, WinHandle, FileTypeString, PDFResolution, OriginallySelectedFile, PDFPageNumber)
    End Function

    ''' <summary>
    ''' InitialBrowseDir is ByRef here, unlike in GetBMPFromImageDialog, so the inner method can
    ''' change the caller's starting folder along with SelectedFile and PDFPageNumber.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> Public Function ShowImageSelectionDialog(ByRef InitialBrowseDir As String, ByVal WinHandle As IntPtr, ByVal FileTypeString As String, ByRef SelectedFile As String, ByRef PDFPageNumber As Integer) As Boolean
        Return CType(FormInstance, Global.TelsaTra.InterOpManager).ShowImageSelectionDialog(InitialBrowseDir, WinHandle, FileTypeString, SelectedFile, PDFPageNumber)
    End Function

    ''' <summary>
    ''' OutputResolution, OutPutBMP and PDFPageNumber are all ByRef, so they can act as outputs as
    ''' well as inputs for the conversion.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> Public Function SaveAsBMPImageFile(ByVal InputImageOrPDF As String, ByRef OutputResolution As Integer, ByRef OutPutBMP As String, ByRef PDFPageNumber As Integer) As Boolean
        Return CType(FormInstance, Global.TelsaTra.InterOpManager).SaveAsBMPImageFile(InputImageOrPDF, OutputResolution, OutPutBMP, PDFPageNumber)
    End Function


    <System.Diagnostics.DebuggerStepThrough()> Public Function DowloadRevitModel(ByVal ProductGUID As String, ByVal DestinationFolder As String, ByRef OutputRevitFile As String) As Boolean
        Return CType(FormInstance, Global.TelsaTra.InterOpManager).DowloadRevitModel(ProductGUID, DestinationFolder, OutputRevitFile)
    End Function

    <System.Diagnostics.DebuggerStepThrough()> Public Overridable Function GetImageFileFromModelFile(ByVal xmlFile As String, ByVal jpgImageFileName As String) As Boolean
        Return CType(FormInstance, Global.TelsaTra.InterOpManager).GetImageFileFromModelFile(xmlFile, jpgImageFileName)
    End Function

    ''' <summary>
    ''' Unlike most members, this one has no DebuggerStepThrough, so the debugger stops inside it.
    ''' It is also the only member that returns a managed Bitmap object instead of a simple value.
    ''' </summary>
    Public Function CreateThumbnailImageByWidth(ByVal imageFile As String, ByVal pixelWidth As Integer) As System.Drawing.Bitmap
        Return CType(FormInstance, Global.TelsaTra.InterOpManager).CreateThumbnailImageByWidth(imageFile, pixelWidth)
    End Function


    ''' <summary>
    ''' Takes an output path and reports success as a Boolean, whereas the width-only variant above
    ''' returns the bitmap itself.
    ''' </summary>
    Public Function CreateThumbnailImageByWidthAndHeight(ByVal imageFile As String, ByVal OutPutBMP As String, ByVal pixelWidth As Integer, ByVal pixelHeight As Integer) As Boolean
        Return CType(FormInstance, Global.TelsaTra.InterOpManager).CreateThumbnailImageByWidthAndHeight(imageFile, OutPutBMP, pixelWidth, pixelHeight)
    End Function


    <System.Diagnostics.DebuggerStepThrough()> Public Overridable Function PackImageToXMLFile(ByVal xmlFile As String, ByVal jpgImageFileName As String, ByVal pixelWidth As Integer) As Boolean
        Return CType(FormInstance, Global.TelsaTra.InterOpManager).PackImageToXMLFile(xmlFile, jpgImageFileName, pixelWidth)
    End Function

    <System.Diagnostics.DebuggerStepThrough()> Public Overridable Function CreateThumbnailImage(ByVal imageFile As String, ByVal newJPGThumbnailImageFile As String, ByVal pixelHeight As Integer) As Boolean
        Return CType(FormInstance, Global.TelsaTra.InterOpManager).CreateThumbnailImage(imageFile, newJPGThumbnailImageFile, pixelHeight)
    End Function

    <System.Diagnostics.DebuggerStepThrough()> Public Overridable Function CreateModelImage(ByVal vmFile As String, ByVal jpgImageFileName As String, ByVal pixelWidth As Integer) As Boolean
        Return CType(FormInstance, Global.TelsaTra.InterOpManager).CreateModelImage(vmFile, jpgImageFileName, pixelWidth)
    End Function

    ''' <summary>
    ''' jpgImageFileName is ByRef, so the image path the caller ends up with is whatever the inner
    ''' method leaves in it, which may differ from the path passed in.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> Public Overridable Function CreatePolarPlotImage(ByVal iesFile As String, ByRef jpgImageFileName As String, ByVal pixelWidth As Integer) As Boolean
        Return CType(FormInstance, Global.TelsaTra.InterOpManager).CreatePolarPlotImage(iesFile, jpgImageFileName, pixelWidth)
    End Function

    <System.Diagnostics.DebuggerStepThrough()> Public Overridable Function ConvertImagetoJPG(ByVal OriginalFile As String, ByVal NewFile As String) As Boolean
        Return CType(FormInstance, Global.TelsaTra.InterOpManager).ConvertImagetoJPG(OriginalFile, NewFile)
    End Function

    <System.Diagnostics.DebuggerStepThrough()> Public Overridable Function ConvertImagetoPNG(ByVal OriginalFile As String, ByVal NewFile As String) As Boolean
        Return CType(FormInstance, Global.TelsaTra.InterOpManager).ConvertImagetoPNG(OriginalFile, NewFile)
    End Function

    <System.Diagnostics.DebuggerStepThrough()> Public Overridable Function GetLuminaireThumbnail_PNG(ByVal iesFile As String, ByVal ProjectDir As String, ByVal pixelHeight As Integer) As String
        Return CType(FormInstance, Global.TelsaTra.InterOpManager).GetLuminaireThumbnail_PNG(iesFile, ProjectDir, pixelHeight)
    End Function

    <System.Diagnostics.DebuggerStepThrough()> Public Overridable Function GetLuminaireThumbnailFile(ByVal iesFile As String, ByVal ProjectDir As String) As String
        Return CType(FormInstance, Global.TelsaTra.InterOpManager).GetLuminaireThumbnailFile(iesFile, ProjectDir)
    End Function

    <System.Diagnostics.DebuggerStepThrough()> Public Overridable Function GetLuminaireThumbnailRef(ByVal iesFile As String) As String
        Return CType(FormInstance, Global.TelsaTra.InterOpManager).GetLuminaireThumbnailRef(iesFile)
    End Function

    ''' <summary>
    ''' DeleteFilesNow is forwarded unchanged, so whether deletion happens or only the returned
    ''' string is built is decided entirely by the inner method.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> Public Overridable Function GetFilesToDelete(ByVal PrintProjectDir As String, ByVal DeleteFilesNow As Boolean) As String
        Return CType(FormInstance, Global.TelsaTra.InterOpManager).GetFilesToDelete(PrintProjectDir, DeleteFilesNow)
    End Function

    <System.Diagnostics.DebuggerStepThrough()> Public Function GetDistributionFromKeyword(ByVal iesFile As String) As String
        Return CType(FormInstance, Global.TelsaTra.InterOpManager).GetDistributionFromKeyword(iesFile)
    End Function

    <System.Diagnostics.DebuggerStepThrough()> Public Function GetEfficiencyFromKeyword(ByVal iesFile As String) As String
        Return CType(FormInstance, Global.TelsaTra.InterOpManager).GetEfficiencyFromKeyword(iesFile)
    End Function


    ''' <summary>
    ''' COM interfaces do not support overloads, so this variant uses a distinct public name while
    ''' forwarding to the same inner GetLocations. The caller's errorMessage variable is passed
    ''' ByRef, so any message the inner method sets comes back to the caller.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> Public Function GetLocations2(ByVal searchString As String,
                                                                             ByRef errorMessage As String) As String()
        Return CType(FormInstance, Global.TelsaTra.InterOpManager).GetLocations(searchString, errorMessage)
    End Function

    <System.Diagnostics.DebuggerStepThrough()> Public Function GetLocations(ByVal searchString As String) As String()
        ' Passing the literal "" to a ByRef parameter makes Visual Basic create a temporary
        ' variable, so any error text the inner method writes is discarded. Callers who need it
        ' must use GetLocations2.
        Return CType(FormInstance, Global.TelsaTra.InterOpManager).GetLocations(searchString, "")
    End Function


    <System.Diagnostics.DebuggerStepThrough()> Public Function GetProductFilesByGUID(ByVal productGUID As String, ByVal BrandName As String, ByVal VisualProjectDir As String) As String
        Return CType(FormInstance, Global.TelsaTra.InterOpManager).GetProductFilesByGUID(productGUID, BrandName, VisualProjectDir)
    End Function

    ''' <summary>
    ''' Identical to GetProductFilesByGUID except that it forwards ProgramDataPath. This mirrors the
    ''' pairing of CheckForProductUpdates with CheckForProductUpdatesWithProdDir.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> Public Function GetProductFilesByGUIDWithProdDir(ByVal productGUID As String, ByVal BrandName As String, ByVal VisualProjectDir As String, ByVal ProgramDataPath As String) As String
        Return CType(FormInstance, Global.TelsaTra.InterOpManager).GetProductFilesByGUIDWithProdDir(productGUID, BrandName, VisualProjectDir, ProgramDataPath)
    End Function


    <System.Diagnostics.DebuggerStepThrough()> Public Function GetWindowsDPI() As Integer
        Return CType(FormInstance, Global.TelsaTra.InterOpManager).GetWindowsDPI()
    End Function

    ''' <summary>
    ''' Unlike the Boolean result, errorMessage is ByRef, so failure details reach the caller
    ''' through that variable.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> Public Function DeleteFolder(ByVal path As String, ByVal removeRootDir As Boolean, ByRef errorMessage As String) As Boolean
        Return CType(FormInstance, Global.TelsaTra.InterOpManager).DeleteFolder(path, removeRootDir, errorMessage)
    End Function

    <System.Diagnostics.DebuggerStepThrough()> Public Function UploadCloudFile(ByVal filePath As String) As Integer
        Return CType(FormInstance, Global.TelsaTra.InterOpManager).UploadCloudFile(filePath)
    End Function

#Region "Logging"

    ''' <summary>
    ''' Every logging member forwards to the same inner instance, so any session begun here is
    ''' associated with that instance, and the later logging calls must go through the same wrapper
    ''' object.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> Public Function StartApplicationSession(ByVal appID As Integer, ByVal visualUserID As Integer, ByVal appName As String, ByVal appVersion As String, ByVal additionalDeviceInfo As String) As Integer
        Return CType(FormInstance, Global.TelsaTra.InterOpManager).StartApplicationSession(appID, visualUserID, appName, appVersion, additionalDeviceInfo)
    End Function

    <System.Diagnostics.DebuggerStepThrough()> Public Sub EndApplicationSession()
        CType(FormInstance, Global.TelsaTra.InterOpManager).EndApplicationSession()
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Public Sub AddLogEntry(ByVal message As String, ByVal extraParameters As String, ByVal featureName As String)
        CType(FormInstance, Global.TelsaTra.InterOpManager).AddLogEntry(message, extraParameters, featureName)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Public Sub PushLogEntries()
        CType(FormInstance, Global.TelsaTra.InterOpManager).PushLogEntries()
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Public Function SendApplicationError(ByVal message As String, ByVal source As String, ByVal otherInfo As String, ByVal showErrorDialog As Boolean, ByVal handled As Boolean) As String
        Return CType(FormInstance, Global.TelsaTra.InterOpManager).SendApplicationError(message, source, otherInfo, showErrorDialog, handled)
    End Function

    ''' <summary>
    ''' Takes an explicit sessionID in place of the session held by the inner instance, but
    ''' otherwise passes the same arguments as SendApplicationError.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> Public Function SendApplicationErrorFromAnotherSession(ByVal sessionID As Integer, ByVal message As String, ByVal source As String, ByVal otherInfo As String, ByVal showErrorDialog As Boolean, ByVal handled As Boolean) As String
        Return CType(FormInstance, Global.TelsaTra.InterOpManager).SendApplicationErrorFromAnotherSession(sessionID, message, source, otherInfo, showErrorDialog, handled)
    End Function

    ''' <summary>
    ''' The quantity, quantityPer and hasPole arguments are forwarded as given, with no range or
    ''' sign checks at this layer.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> Public Sub AddLuminaireToProjectTracking(ByVal photomGUID As String, ByVal catalog As String, ByVal manufac As String, ByVal quantity As Integer, ByVal quantityPer As Integer, ByVal hasPole As Boolean)
        CType(FormInstance, Global.TelsaTra.InterOpManager).AddLuminaireToProjectTracking(photomGUID, catalog, manufac, quantity, quantityPer, hasPole)
    End Sub

    ''' <summary>
    ''' Like every member here, it adds no validation, so null or empty projectTitle and fileName
    ''' values reach the inner method unchanged.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> Public Sub SendProjectTracking(ByVal projectID As Integer, ByVal projectTitle As String, ByVal fileName As String)
        CType(FormInstance, Global.TelsaTra.InterOpManager).SendProjectTracking(projectID, projectTitle, fileName)
    End Sub

#End Region

End Class
End Namespace
