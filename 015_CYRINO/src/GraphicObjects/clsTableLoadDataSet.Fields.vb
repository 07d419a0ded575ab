Namespace GraphicObjects
    Partial Friend Class clsTableLoadDataSet
        ''' <summary>The table the data set is loaded into.</summary>
        Private tbl As TableGraphic
    End Class
End Namespace
