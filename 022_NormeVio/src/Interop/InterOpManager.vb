Imports System.Runtime.InteropServices
Imports Microsoft.InteropFormTools

Namespace Interop
''' <summary>
''' The Guid fixes the CLSID that COM clients create this class by, so changing it breaks existing
''' registrations. With AutoDual the exported interface follows member declaration order. Inserting,
''' removing or reordering members, or changing a signature, shifts the layout that early-bound
''' clients compiled against, so new members belong at the end.
''' </summary>
<Guid("211747A7-A5AA-4376-B86F-7E8F7B833C20"), ClassInterface(ClassInterfaceType.AutoDual), ComVisible(True)> _
Public Class InterOpManager
  Inherits InteropFormProxyBase

  ''' <summary>
  ''' Every member below casts FormInstance to this concrete type with DirectCast. If any other
  ''' object were assigned, each call would throw InvalidCastException.
  ''' </summary>
  Public Sub New()
    ' This is assigned before RegisterFormInstance runs, so the registration acts on the same
    ' instance that every member forwards to.
    MyBase.FormInstance = New NormeVio.InterOpManager
    MyBase.RegisterFormInstance()
  End Sub

#Region "PUBLIC INTERFACE - EXPOSED TO INTEROP"

  ''' <summary>
  ''' DebuggerStepThrough makes the debugger step past these one-line forwarders into the target.
  ''' The two thumbnail members without the attribute are stepped into normally. An exception thrown
  ''' here or in the target reaches the COM caller as a failed HRESULT, which VB6 raises as a
  ''' runtime error.
  ''' </summary>
  <DebuggerStepThrough()> _
  Public Sub SetDirectoryLocations(ByVal programDataDir As String)

    DirectCast(MyBase.FormInstance, NormeVio.InterOpManager).SetDirectoryLocations(programDataDir)

  End Sub

  <DebuggerStepThrough()> _
  Public Overridable Function InitializeDialogs() As Boolean
    Return DirectCast(MyBase.FormInstance, NormeVio.InterOpManager).InitializeDialogs()
  End Function

  <DebuggerStepThrough()> _
  Public Overridable Sub CheckForProductUpdates(ByVal Silent As Boolean)
    DirectCast(MyBase.FormInstance, NormeVio.InterOpManager).CheckForProductUpdates(Silent)
  End Sub

  <DebuggerStepThrough()> _
  Public Overridable Sub CheckForProductUpdatesWithProdDir(ByVal Silent As Boolean, ByVal ProgramDataPath As String)
    DirectCast(MyBase.FormInstance, NormeVio.InterOpManager).CheckForProductUpdatesWithProdDir(Silent, ProgramDataPath)
  End Sub

  <DebuggerStepThrough()> _
  Public Overridable Function GetBMPFromImageDialog(
                                                     ByVal ImageFileName As String,
                                                     ByVal InitialBrowseDir As String,
                                                     ByVal WinHandle As IntPtr,
                                                     ByVal FileTypeString As String,
                                                     ByVal PDFResolution As Integer,
                                                     ByRef OriginallySelectedFile As String,
                                                     ByRef PDFPageNumber As Integer) As String

    ' OriginallySelectedFile and PDFPageNumber are forwarded by reference, so anything the target
    ' writes to them reaches the COM caller's variables. Making them ByVal here would leave the
    ' caller's values unchanged.
    Return DirectCast(MyBase.FormInstance, NormeVio.InterOpManager).
                          GetBMPFromImageDialog(
                                                 ImageFileName,
                                                 InitialBrowseDir,
                                                 WinHandle,
                                                 FileTypeString,
                                                 PDFResolution,
                                                 OriginallySelectedFile,
                                                 PDFPageNumber)

  End Function

  ''' <summary>
  ''' Here InitialBrowseDir is ByRef, unlike in GetBMPFromImageDialog, so any value the target
  ''' writes back replaces the caller's directory.
  ''' </summary>
  <DebuggerStepThrough()> _
  Public Function ShowImageSelectionDialog(ByRef InitialBrowseDir As String, ByVal WinHandle As IntPtr, ByVal FileTypeString As String, ByRef SelectedFile As String, ByRef PDFPageNumber As Integer) As Boolean
    Return DirectCast(MyBase.FormInstance, NormeVio.InterOpManager).ShowImageSelectionDialog(InitialBrowseDir, WinHandle, FileTypeString, SelectedFile, PDFPageNumber)
  End Function

  'Use this function for converting an image to BMP (used for screenshots, converting images from PDF files, etc)
  <DebuggerStepThrough()> _
  Public Function SaveAsBMPImageFile(ByVal InputImageOrPDF As String, ByRef OutputResolution As Integer, ByRef OutPutBMP As String, ByRef PDFPageNumber As Integer) As Boolean
    ' OutputResolution and PDFPageNumber are ByRef. Changing either to ByVal changes the exported
    ' signature as well as dropping any value written back.
    Return DirectCast(MyBase.FormInstance, NormeVio.InterOpManager).SaveAsBMPImageFile(InputImageOrPDF, OutputResolution, OutPutBMP, PDFPageNumber)
  End Function

  ''' <summary>
  ''' COM clients bind to this exact spelling. Correcting the name breaks callers that look it up by
  ''' name.
  ''' </summary>
  <DebuggerStepThrough()> _
  Public Function DowloadRevitModel(ByVal ProductGUID As String, ByVal DestinationFolder As String, ByRef OutputRevitFile As String) As Boolean
    Return DirectCast(MyBase.FormInstance, NormeVio.InterOpManager).DowloadRevitModel(ProductGUID, DestinationFolder, OutputRevitFile)
  End Function

  <DebuggerStepThrough()> _
  Public Overridable Function GetImageFileFromModelFile(ByVal xmlFile As String, ByVal jpgImageFileName As String) As Boolean
    Return DirectCast(MyBase.FormInstance, NormeVio.InterOpManager).GetImageFileFromModelFile(xmlFile, jpgImageFileName)
  End Function

  ''' <summary>
  ''' This returns a managed Bitmap rather than a file name or flag, so the COM caller receives a
  ''' wrapper around a .NET object.
  ''' </summary>
  Public Function CreateThumbnailImageByWidth(ByVal imageFile As String, ByVal pixelWidth As Integer) As Bitmap
    Return DirectCast(MyBase.FormInstance, NormeVio.InterOpManager).CreateThumbnailImageByWidth(imageFile, pixelWidth)
  End Function

  Public Function CreateThumbnailImageByWidthAndHeight(ByVal imageFile As String, ByVal OutPutBMP As String, ByVal pixelWidth As Integer, ByVal pixelHeight As Integer) As Boolean
    Return DirectCast(MyBase.FormInstance, NormeVio.InterOpManager).CreateThumbnailImageByWidthAndHeight(imageFile, OutPutBMP, pixelWidth, pixelHeight)
  End Function

  <DebuggerStepThrough()> _
  Public Overridable Function PackImageToXMLFile(ByVal xmlFile As String, ByVal jpgImageFileName As String, ByVal pixelWidth As Integer) As Boolean
    Return DirectCast(MyBase.FormInstance, NormeVio.InterOpManager).PackImageToXMLFile(xmlFile, jpgImageFileName, pixelWidth)
  End Function

  <DebuggerStepThrough()> _
  Public Overridable Function CreateThumbnailImage(ByVal imageFile As String, ByVal newJPGThumbnailImageFile As String, ByVal pixelHeight As Integer) As Boolean
    Return DirectCast(MyBase.FormInstance, NormeVio.InterOpManager).CreateThumbnailImage(imageFile, newJPGThumbnailImageFile, pixelHeight)
  End Function

  <DebuggerStepThrough()> _
  Public Overridable Function CreateModelImage(ByVal vmFile As String, ByVal jpgImageFileName As String, ByVal pixelWidth As Integer) As Boolean
    Return DirectCast(MyBase.FormInstance, NormeVio.InterOpManager).CreateModelImage(vmFile, jpgImageFileName, pixelWidth)
  End Function

  ''' <summary>
  ''' jpgImageFileName is ByRef here, unlike in the neighbouring image methods. Changing it to ByVal
  ''' alters the exported signature and drops any name the target writes back.
  ''' </summary>
  <DebuggerStepThrough()> _
  Public Overridable Function CreatePolarPlotImage(ByVal iesFile As String, ByRef jpgImageFileName As String, ByVal pixelWidth As Integer) As Boolean
    Return DirectCast(MyBase.FormInstance, NormeVio.InterOpManager).CreatePolarPlotImage(iesFile, jpgImageFileName, pixelWidth)
  End Function

  <DebuggerStepThrough()> _
  Public Overridable Function ConvertImagetoJPG(ByVal OriginalFile As String, ByVal NewFile As String) As Boolean
    Return DirectCast(MyBase.FormInstance, NormeVio.InterOpManager).ConvertImagetoJPG(OriginalFile, NewFile)
  End Function

  <DebuggerStepThrough()> _
  Public Overridable Function ConvertImagetoPNG(ByVal OriginalFile As String, ByVal NewFile As String) As Boolean
    Return DirectCast(MyBase.FormInstance, NormeVio.InterOpManager).ConvertImagetoPNG(OriginalFile, NewFile)
  End Function

  <DebuggerStepThrough()> _
  Public Overridable Function GetLuminaireThumbnail_PNG(ByVal iesFile As String, ByVal ProjectDir As String, ByVal pixelHeight As Integer) As String
    Return DirectCast(MyBase.FormInstance, NormeVio.InterOpManager).GetLuminaireThumbnail_PNG(iesFile, ProjectDir, pixelHeight)
  End Function

  ''' <summary>
  ''' VS2015 SP3 This is the same as GetLuminaireThumbnailRef except it returns a filename ready for the VisualDirs
  ''' file download in the caller app.
  ''' </summary>
  <DebuggerStepThrough()> _
  Public Overridable Function GetLuminaireThumbnailFile(ByVal iesFile As String, ByVal ProjectDir As String) As String
    Return DirectCast(MyBase.FormInstance, NormeVio.InterOpManager).GetLuminaireThumbnailFile(iesFile, ProjectDir)
  End Function
  ''' <summary>
  ''' The returned string is a reference form. GetLuminaireThumbnailFile above is the variant that
  ''' takes ProjectDir and yields a file name.
  ''' </summary>
  <DebuggerStepThrough()> _
  Public Overridable Function GetLuminaireThumbnailRef(ByVal iesFile As String) As String
    Return DirectCast(MyBase.FormInstance, NormeVio.InterOpManager).GetLuminaireThumbnailRef(iesFile)
  End Function

  <DebuggerStepThrough()> _
  Public Overridable Function GetFilesToDelete(ByVal PrintProjectDir As String, ByVal DeleteFilesNow As Boolean) As String
    Return DirectCast(MyBase.FormInstance, NormeVio.InterOpManager).GetFilesToDelete(PrintProjectDir, DeleteFilesNow)
  End Function

  <DebuggerStepThrough()>
  Public Function GetDistributionFromKeyword(ByVal iesFile As String) As String
    Return DirectCast(MyBase.FormInstance, NormeVio.InterOpManager).GetDistributionFromKeyword(iesFile)
  End Function

  <DebuggerStepThrough()>
  Public Function GetEfficiencyFromKeyword(ByVal iesFile As String) As String
    Return DirectCast(MyBase.FormInstance, NormeVio.InterOpManager).GetEfficiencyFromKeyword(iesFile)
  End Function

  ''' <summary>
  ''' This keeps a distinct name because COM has no overloading. An overload of GetLocations would
  ''' be exported under a decorated name that callers would have to use. Both names forward to the
  ''' same target method.
  ''' </summary>
  <DebuggerStepThrough()> _
  Public Function GetLocations2(ByVal searchString As String, ByRef errorMessage As String) As String()
    Return DirectCast(MyBase.FormInstance, NormeVio.InterOpManager).GetLocations(searchString, errorMessage)
  End Function

  <DebuggerStepThrough()> _
  Public Function GetLocations(ByVal searchString As String) As String()
    ' A literal is passed for the error message, so no error text reaches the caller of this
    ' member. If the target parameter is ByRef, VB passes a temporary copy, and anything written
    ' to it is discarded. Callers that need the error text use GetLocations2.
    Return DirectCast(MyBase.FormInstance, NormeVio.InterOpManager).GetLocations(searchString, "")
  End Function

  <DebuggerStepThrough()> _
  Public Function GetProductFilesByGUID(ByVal productGUID As String, ByVal BrandName As String, ByVal VisualProjectDir As String) As String
    Return DirectCast(MyBase.FormInstance, NormeVio.InterOpManager).GetProductFilesByGUID(productGUID, BrandName, VisualProjectDir)
  End Function

  ''' <summary>
  ''' This forwards the same arguments as GetProductFilesByGUID plus ProgramDataPath, which is
  ''' passed through unchanged.
  ''' </summary>
  <DebuggerStepThrough()> _
  Public Function GetProductFilesByGUIDWithProdDir(ByVal productGUID As String, ByVal BrandName As String, ByVal VisualProjectDir As String, ByVal ProgramDataPath As String) As String
    Return DirectCast(MyBase.FormInstance, NormeVio.InterOpManager).GetProductFilesByGUIDWithProdDir(productGUID, BrandName, VisualProjectDir, ProgramDataPath)
  End Function

  ''' <summary>
  ''' CYRINO PowerMode Enhancement: interop to support dialog scaling in Python  (for flat controls like Datagridview)
  ''' </summary>
  <DebuggerStepThrough()> _
  Public Function GetWindowsDPI() As Integer
    Return DirectCast(MyBase.FormInstance, NormeVio.InterOpManager).GetWindowsDPI
  End Function

  ''' <summary>VS2015 SP3 Fix a photometry rendudancy issue when catalog specs change</summary>
  <DebuggerStepThrough()> _
  Public Function DeleteFolder(ByVal path As String, ByVal removeRootDir As Boolean, ByRef errorMessage As String) As Boolean
    Return DirectCast(MyBase.FormInstance, NormeVio.InterOpManager).DeleteFolder(path, removeRootDir, errorMessage)
  End Function

#Region "Updated Sept 16, 2014"

  ''' <summary>
  ''' Upload a file to the cloud file system and return the cloud file ID (or -1 for an error condition)
  ''' </summary>
  ''' <param name="filePath">Full path to the file you want to upload to the cloud.</param>
  ''' <returns>An integer file ID (or -1 for error)</returns>
  ''' <remarks>The file is associated with the current logged-in user for this session.  If no user
  ''' has been logged in by the time of the call to this method, the file will be associated with the
  ''' default "guest" user account.</remarks>
  <DebuggerStepThrough()> _
  Public Function UploadCloudFile(ByVal filePath As String) As Integer
    ' Callers have to test the result for -1 before treating it as a file ID.
    Return DirectCast(MyBase.FormInstance, NormeVio.InterOpManager).UploadCloudFile(filePath)
  End Function

  ''' <summary>
  ''' Start a new application session.
  ''' </summary>
  ''' <param name="appID">Integer Application ID</param>
  ''' <param name="visualUserID">Integer Visual User ID.  This would have been established earlier upon logon, or if not, can be passed as -1 for now.</param>
  ''' <param name="appName">Name of the application</param>
  ''' <param name="appVersion">Application version</param>
  ''' <param name="additionalDeviceInfo">Additional device information (in this version of the app we'll just pass in a MAC address.)</param>
  ''' <returns>Session ID (positive integer) upon success, -1 on failure.</returns>
  ''' <remarks>If this is called more than once without first calling EndApplicationSession, the server-side class will return the same session ID for each subsequent call.</remarks>
  <DebuggerStepThrough()> _
  Public Function StartApplicationSession(ByVal appID As Integer, ByVal visualUserID As Integer, ByVal appName As String, ByVal appVersion As String, ByVal additionalDeviceInfo As String) As Integer
    ' The session ID comes from the return value and is not stored by this proxy.
    ' SendApplicationErrorFromAnotherSession is the member that takes a session ID explicitly.
    Return DirectCast(MyBase.FormInstance, NormeVio.InterOpManager).StartApplicationSession(appID, visualUserID, appName, appVersion, additionalDeviceInfo)
  End Function

  ''' <summary>
  ''' End an application session.  (CAUTION: An "end" will be sent to the server automatically by the server-side application context object upon app exit, if the EndApplcationSession method has not been explicitly called at the end of the session by then.)
  ''' </summary>
  ''' <remarks>This will send the "end" token to the server and will dispose of the server-side context object for this session.</remarks>
  <DebuggerStepThrough()> _
  Public Sub EndApplicationSession()
    DirectCast(MyBase.FormInstance, NormeVio.InterOpManager).EndApplicationSession()
  End Sub

  ''' <summary>
  ''' Add a log entry to the log cache that can be pushed later to the server en masse for speed purposes.  NOTE: If an End Application Session is called after adding a log entry, it will automatically push the log entries for that session ID, so there is no need to call PushLogEntries unless you do not expect to call EndApplicationSession in the near future.
  ''' </summary>
  ''' <param name="message">The message to log</param>
  ''' <param name="extraParameters">Extra parameters to pass (if needed for some reason, if not just use an empty string or the Nothing constant as the parameter)</param>
  ''' <remarks>The log entry will not actually go to the server until it is manually pushed by calling PushLogEntries.  If you wish,
  ''' add as many log entries as you wish and then push them all at once by calling PushLogEntries.</remarks>
  <DebuggerStepThrough()> _
  Public Sub AddLogEntry(ByVal message As String, ByVal extraParameters As String, ByVal featureName As String)
    DirectCast(MyBase.FormInstance, NormeVio.InterOpManager).AddLogEntry(message, extraParameters, featureName)
  End Sub

  ''' <summary>
  '''Push the embedded log entries to the cloud server.
  ''' </summary>
  ''' <remarks>See comments for the AddLogEntry method.</remarks>
  <DebuggerStepThrough()> _
  Public Sub PushLogEntries()
    DirectCast(MyBase.FormInstance, NormeVio.InterOpManager).PushLogEntries()
  End Sub

  ''' <summary>
  ''' Send application errors to the error server for catalog-key application tracking.
  ''' </summary>
  ''' <param name="message">Error message</param>
  ''' <param name="source">Error source</param>
  ''' <param name="otherInfo">Other error info</param>
  ''' <param name="showErrorDialog">Show modal error dialog</param>
  ''' <param name="handled">Error handled</param>
  ''' <returns>(String) Empty string upon success, error message on failure.</returns>
  ''' <remarks>The reason we pass in all the error-info, even though we obtain it here, is to preserve original error state.  If you allow this
  ''' method to obtain error state, the obtained error state will be the state from the call to this function, not from the point in your VB6 code 
  ''' where you understand what the error terms actually mean.</remarks>
  <DebuggerStepThrough()> _
  Public Function SendApplicationError(ByVal message As String, ByVal source As String, ByVal otherInfo As String, ByVal showErrorDialog As Boolean, ByVal handled As Boolean) As String
    ' The returned string is empty on success. A caller that ignores it cannot tell whether the
    ' report was sent.
    Return DirectCast(MyBase.FormInstance, NormeVio.InterOpManager).SendApplicationError(message, source, otherInfo, showErrorDialog, handled)
  End Function

  ''' <summary>
  ''' This takes the same arguments as SendApplicationError plus a sessionID, which is forwarded
  ''' unchanged so the error can be tied to a session other than the one this proxy started.
  ''' </summary>
  <DebuggerStepThrough()>
  Public Function SendApplicationErrorFromAnotherSession(ByVal sessionID As Integer, ByVal message As String, ByVal source As String, ByVal otherInfo As String, ByVal showErrorDialog As Boolean, ByVal handled As Boolean) As String
    Return DirectCast(MyBase.FormInstance, NormeVio.InterOpManager).SendApplicationErrorFromAnotherSession(sessionID, message, source, otherInfo, showErrorDialog, handled)
  End Function

  ''' <summary>
  ''' Add an individual luminaire instance to a project at the current catalog key level for tracking purposes.
  ''' </summary>
  ''' <param name="photomGUID">GUID of the photometry on which this catalog is to be based</param>
  ''' <param name="catalog">Catalog</param>
  ''' <param name="manufac">Manufacturer</param>
  ''' <param name="quantity">Overall quantity of this fixture in the project</param>
  ''' <param name="quantityPer">Per-fixture quantity (Should be 1 except for arrays)</param>
  ''' <remarks>This method must be called *after* a call to StartApplicationSession.  This method will actually write a new log entry
  ''' to the log table, which can then be pushed immediately by calling the PushLogEntries method within the current session (or automatically
  ''' by calling EndApplicationSession.</remarks>
  <DebuggerStepThrough()> _
  Public Sub AddLuminaireToProjectTracking(ByVal photomGUID As String, ByVal catalog As String, ByVal manufac As String, ByVal quantity As Integer, ByVal quantityPer As Integer, ByVal hasPole As Boolean)
    ' quantity and quantityPer are forwarded as given. No range check is made here on zero or
    ' negative counts.
    DirectCast(MyBase.FormInstance, NormeVio.InterOpManager).AddLuminaireToProjectTracking(photomGUID, catalog, manufac, quantity, quantityPer, hasPole)
  End Sub

  ''' <summary>
  ''' Log project status.
  ''' </summary>
  ''' <param name="projectID">Current project ID (or -1 if not yet semi-permanently stored in a project.)</param>
  ''' <param name="projectTitle">Project title</param>
  ''' <param name="fileName">File name</param>
  <DebuggerStepThrough()> _
  Public Sub SendProjectTracking(ByVal projectID As Integer, ByVal projectTitle As String, ByVal fileName As String)
    ' projectID is forwarded unchanged, including -1 for a project that has not been stored yet.
    DirectCast(MyBase.FormInstance, NormeVio.InterOpManager).SendProjectTracking(projectID, projectTitle, fileName)
  End Sub

#End Region

#End Region 'PUBLIC INTERFACE - EXPOSED TO INTEROP

End Class
End Namespace
