' Part of a Windows form for browsing photometric items, holding designer disposal, control
' fields, Win32 declarations for pausing window redraw, and the browse state (search path and
' brand, sort keys, current view, selected item, brand and family, web page and tree nodes) that
' the form's other parts share.
Imports System.IO
Imports System.Runtime.InteropServices
Imports TreeView2
Imports System.Web
Imports System.Drawing.Drawing2D
Imports LTProjectLib
Imports DevComponents.DotNetBar
Imports DevComponents.DotNetBar.Controls
Imports DevComponents.AdvTree
Imports LTInterop
Imports System.Web.UI.Design

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frmBrowseDialog
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Components are released only on an explicit dispose; when disposing is False, managed
        ' objects are left alone, and components stays Nothing if the designer created none.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base call runs in both cases so the form's window handle is always released.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents SOLDEDORLogo As System.Windows.Forms.PictureBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents tmrDBMode As System.Windows.Forms.Timer
    Friend WithEvents btnExport As System.Windows.Forms.Button

#Region "Declarations"
    ''' <summary>
    ''' Win32 message that turns redraw off when sent through SendMessage with a zero wParam and
    ''' back on with a nonzero wParam.
    ''' </summary>
    Const WM_SETREDRAW As Int32 = &HB

    ''' <summary>
    ''' Passing IntPtr.Zero unlocks, and only one window can be locked at a time, so each lock needs
    ''' a matching unlock.
    ''' </summary>
    <DllImport("user32", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)>
    Public Shared Function LockWindowUpdate(ByVal hWndLock As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' Used with WM_SETREDRAW.
    ''' </summary>
    <DllImport("user32.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
    Public Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal wMsg As Int32, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr
    End Function

    Public cloudClient As IXRARIX.CloudServices.ProductDataClient
    Public cLogging As clsLog
    Private cc As PhotometryTELDENO.PhotomTeldeno

    Private SearchPath As String
    Private SearchBrand As String
    Private m_ReturnedFiles As String
    Private CurrentView As Views
    Private _ShiftDown As Boolean
    Private _ControlDown As Boolean

    Public lstSort As String 'sort by
    Public lstSort2 As String 'sort by

    Private lstList As System.Windows.Forms.ListView
    Private lstItem As PhotometricItem 'the item currently being highlighted or selected
    Private lstBrandAcronym As String
    Private lstFamily As String
    Private lstFamilyID As Integer
    Private LastBrand As String
    Private LastWebpage As String
    Private m_ProjectDirectory As String 'Project

    Public BrowseListID As String

    Private lstFile As String

    ''' <summary>
    ''' Protected, so derived forms can read and change the list style.
    ''' </summary>
    Protected lstStyle As BrowseListStyles

    Private lastOTs As List(Of IXRARIX.CloudServices.VisualPublicProdData.optionValue)

    Public lastWebTreeNode As System.Windows.Forms.TreeNode
    Private lastNode As DevComponents.AdvTree.Node
    Private lstWebpageItem As IXRARIX.CloudServices.VisualPublicProdData.webPageItem
    Private soldedorNode As DevComponents.AdvTree.Node

#End Region

End Class
