' Implements a small dialog that turns a length the user types into a real-world size in inches
' for a selected on-screen span of an image. The caller sets the surface, image and selected pixel
' length before showing it. On OK it sets actualSizeInInches and closes with DialogResult.OK.
Imports CYRINO.GraphicObjects.Enums
Public Class frmTemplateSave
    Public surface As CYRINO.DesignSurface.DesignSurface
    Public img As CYRINO.GraphicObjects.ImageGraphic
    Public selectedPixelValue As Single
    Public actualSizeInInches As Single
    Private selectionLineIn As Single
    Dim InputUnit As String = "ft"

    Private Sub frmTemplateSave_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Any unit other than feet or inches makes the input be read as metres.
        If Not (surface.Surface.UnitOfMeasure = UOMs.Feet Or surface.Surface.UnitOfMeasure = UOMs.Inches) Then
            InputUnit = "M"
        End If
        Me.Label2.Text = String.Format("{0} equals {1} on screen", InputUnit, surface.Surface.GetScaleLabel_H(selectedPixelValue))
    End Sub

    Private Sub frmTemplateSave_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        Try
            ' Selecting all text lets typing replace the current value at once. Errors here are
            ' ignored.
            Me.TextBox1.Select()
            Me.TextBox1.SelectAll()
        Catch ex As Exception
        End Try
    End Sub
    Private Sub bOK_Click(sender As Object, e As EventArgs) Handles bOK.Click
        If IsNumeric(Me.TextBox1.Text) Then
            ' The typed value is read in the unit InputUnit shows: feet are multiplied by 12
            ' (2 becomes 24), metres by 1 / 0.0254.
            Dim value = CDbl(Me.TextBox1.Text) * If(InputUnit = "M", 1 / 0.0254, 12) ' convert ft or m -> inches
            ' dpi cancels out of the ratio below, so factor is img.Width divided by
            ' selectedPixelValue. Example: width 400 and a 100-pixel selection give 4, so 2 ft,
            ' which is 24 inches, becomes 96.
            Dim dpi As Single = (img.Width * 1 / img.Image.Width)
            Dim pixelValueCm As Single = img.Width * 1 * dpi
            Dim pixelValuePxAdjusted As Single = selectedPixelValue * dpi
            Dim factor As Single = pixelValueCm / pixelValuePxAdjusted
            actualSizeInInches = factor * value


            Me.DialogResult = DialogResult.OK
            Me.Close()
        Else
            ' Non-numeric input is reset to 1 and the dialog stays open.
            Me.TextBox1.Text = 1
        End If
    End Sub

    Private Sub bCancel_Click(sender As Object, e As EventArgs) Handles bCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub


End Class
