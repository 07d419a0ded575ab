Namespace GraphicObjects
    ''' <summary>
    ''' A note: a block of text on the page (typed, or read from a .txt file) that grows to fit its
    ''' text. It is saved and loaded as a label under its own element name.
    ''' </summary>
    <Serializable()> Public Class NoteGraphic
        Inherits LabelGraphic

        Public Sub New()
            MyBase.New()
            Text = "Note"
            AutoSize = True
        End Sub

        Public Overrides ReadOnly Property Name() As String
            Get
                Return "Note"
            End Get
        End Property
    End Class
End Namespace
