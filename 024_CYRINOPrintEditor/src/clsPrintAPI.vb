Imports System.Runtime.InteropServices

''' <summary>
''' Wraps spooler and kernel32 calls that show the driver's document properties dialog against a
''' PrinterSettings and that check whether a printer can be queried.
''' </summary>
Public Class clsPrintAPI

    ' for detecting if printer is available printing
    Private Declare Auto Function GlobalLock Lib "kernel32.dll" (ByVal handle As IntPtr) As IntPtr

    Private Declare Auto Function GlobalUnlock Lib "kernel32.dll" (ByVal handle As IntPtr) As Integer

    Private Declare Auto Function GlobalFree Lib "kernel32.dll" (ByVal handle As IntPtr) As IntPtr

    Private Declare Auto Function DocumentProperties Lib "winspool.drv" (ByVal hWnd As IntPtr, ByVal hPrinter As IntPtr, ByVal pDeviceName As String, ByVal pDevModeOutput As IntPtr,
ByVal pDevModeInput As IntPtr, ByVal fMode As Integer) As Integer

    Private Declare Function OpenPrinter Lib "winspool.drv" Alias "OpenPrinterA" (
                    ByVal pPrinterName As String,
                    ByRef phPrinter As Long,
                    ByVal pDefault As PRINTER_DEFAULTS) As Long
    Private Declare Function ClosePrinter Lib "winspool.drv" (ByVal hPrinter As Long) As Long
    Private Declare Function PrinterProperties Lib "winspool.drv" (ByVal hwnd As Long, ByVal hPrinter As Long) As Long
    Private Declare Function GetPrinter Lib "winspool.drv" Alias "GetPrinterA" (
                    ByVal hPrinter As Long,
                    ByVal Level As Long,
                    ByRef pPrinter As Byte,
                    ByVal cbBuf As Long,
                    ByRef pcbNeeded As Long) As Long


    Private hPrinter As Long

    Private Enum PrinterStatus
        PrinterIdle = 3
        PrinterPrinting = 4
        PrinterWarmingUp = 5
    End Enum

    Private Structure PRINTER_DEFAULTS
        Dim pDatatype As String
        Dim pDevMode As Long
        Dim DesiredAccess As Long
    End Structure
    ''' <summary>
    ''' Win32 PRINTER_ACCESS_USE: enough to print and to query the printer, not to change its
    ''' configuration.
    ''' </summary>
    Const PRINTER_ACCESS_USE As Long = 8

    ''' <summary>
    ''' Works with whatever hPrinter this instance already holds and closes it when done, so call
    ''' order against the other members matters.
    ''' </summary>
    Public Sub OpenPrinterPropertiesDialog2(ByRef Settings As Drawing.Printing.PrinterSettings, ByVal frm As Form)
        Dim hDevMode As System.IntPtr
        Dim devMode As System.IntPtr

        'obtain the hDevMode of a PrinterSetting object 
        hDevMode = Settings.GetHdevmode(Settings.DefaultPageSettings)

        'lock the DevMode handle and get pointer to DevMode 
        devMode = GlobalLock(hDevMode)
        'Call the dialog passing -it a pointer to the current Devmode to show
        'what's selected now
        DocumentProperties(frm.Handle, hPrinter, Settings.PrinterName.Normalize(), devMode, devMode, 14)

        'Unlock the DevMode handle. 
        GlobalUnlock(hDevMode)

        'Read the new DEVMODE values Back into the PrinterSettings 
        'object
        Settings.SetHdevmode(hDevMode)

        ' Page settings keep their own copy of paper and orientation, so both objects are loaded
        ' from the edited DEVMODE.
        Settings.DefaultPageSettings.SetHdevmode(hDevMode)

        ' clean up
        CloseThePrinter()
        ' The handle from GetHdevmode belongs to the caller and is freed only after both
        ' SetHdevmode calls have read from it.
        GlobalFree(hDevMode)

    End Sub

    Public Sub OpenPrinterPropertiesDialog(ByRef Settings As Drawing.Printing.PrinterSettings, ByVal frm As Form)
        Dim hDevMode As System.IntPtr
        Dim devMode As System.IntPtr

        'obtain the hDevMode of a PrinterSetting object 
        hDevMode = Settings.GetHdevmode(Settings.DefaultPageSettings)

        ' OpenThePrinter closes any handle left open by an earlier call before opening a new one.
        hPrinter = OpenThePrinter(Settings.PrinterName.Normalize())

        GlobalFree(hDevMode)
        hDevMode = Settings.GetHdevmode(Settings.DefaultPageSettings)

        'lock the DevMode handle and get pointer to DevMode 
        devMode = GlobalLock(hDevMode)
        'Call the dialog passing -it a pointer to the current Devmode to show
        'what's selected now
        DocumentProperties(frm.Handle, hPrinter, Settings.PrinterName, devMode, devMode, 14)

        'Unlock the DevMode handle. 
        GlobalUnlock(hDevMode)

        'Read the new DEVMODE values Back into the PrinterSettings 
        'object
        Settings.SetHdevmode(hDevMode)
        Settings.DefaultPageSettings.SetHdevmode(hDevMode)

        GlobalFree(hDevMode)

    End Sub
    ''' <summary>
    ''' Resetting to 0 marks that nothing is open, so a second call does not close again.
    ''' </summary>
    Private Sub CloseThePrinter()

        If hPrinter <> 0 Then ClosePrinter(hPrinter)
        hPrinter = 0
    End Sub

    ''' <summary>
    ''' Returns 0 if an error is raised, after trying to close whatever hPrinter holds.
    ''' </summary>
    Private Function OpenThePrinter(ByVal xs_DeviceName As String) As Long

        Dim RetClosePrinter As Long
        Dim rv As Long

        'Here we use the Printer Driver name as our Printer name.

        On Error GoTo SubError

        CloseThePrinter()

        'Defaults Needed for OpenPrinter.
        ' Structure Does not seem to work with Strings defined as 
        '      As String * 64,
        ' Creates and Illegal Operation, VB reports Subscript out of Range.
        Dim MyPrinterDefaults As PRINTER_DEFAULTS

        'Set Desired Access to PRINTER_ACCESS_USE
        MyPrinterDefaults.DesiredAccess = PRINTER_ACCESS_USE
        ' A null datatype and DEVMODE ask OpenPrinter for the printer's own defaults.
        MyPrinterDefaults.pDatatype = Nothing
        MyPrinterDefaults.pDevMode = 0

        ' OpenPrinterA takes the name as ANSI; the API returns zero on failure.
        rv = OpenPrinter(xs_DeviceName, hPrinter, MyPrinterDefaults)
        Return If(rv <> 0, hPrinter, 0L)

SubError:
        OpenThePrinter = 0
        RetClosePrinter = ClosePrinter(hPrinter)
    End Function

    ''' <summary>
    ''' Pins e only long enough to read its address; the pin is released before the value is
    ''' returned.
    ''' </summary>
    Public Function VarPtr(ByVal e As Object) As Integer
        Dim GC As GCHandle = GCHandle.Alloc(e, GCHandleType.Pinned)
        Dim gcPtr As Integer = GC.AddrOfPinnedObject().ToInt32()
        GC.Free()
        Return gcPtr
    End Function

    ''' <summary>
    ''' True only when the level 2 GetPrinter call succeeds for the named printer.
    ''' </summary>
    Public Function IsConnected(printerName As String) As Boolean
        Dim bRet As Boolean = False
        Dim lAns As Long
        ' Without winspool (Mono on Linux) the printer is asked through CUPS by PrinterSettings.
        ' An unknown name makes Mono's PrinterSettings throw: that printer is not connected either.
        If Environment.OSVersion.Platform = PlatformID.Unix Then
            Try
                Return New Drawing.Printing.PrinterSettings With {.PrinterName = printerName}.IsValid
            Catch ex As Exception
                Return False
            End Try
        End If
        hPrinter = OpenThePrinter(printerName)
        If hPrinter > 0 Then
            'Possible PrinterStatus values are:
            ' PrinterWarmingUp = 5
            ' PrinterPrinting = 4
            ' PrinterIdle = 3
            Dim pkLevel As Long = 2
            Dim pcbNeeded As Long

            ' This call passes no buffer, only to learn the size needed in pcbNeeded.
            lAns = GetPrinter(hPrinter, pkLevel, 0, 0, pcbNeeded)

            Dim pPrinter(pcbNeeded - 1) As Byte

            lAns = GetPrinter(hPrinter, pkLevel, pPrinter(0), pcbNeeded, pcbNeeded)
            If lAns <> 0 Then
                bRet = True
            Else
                bRet = False
            End If
            ' The handle is closed whether or not the query succeeded.
            CloseThePrinter()
            Return bRet
        Else
            Return False
        End If

    End Function
End Class
