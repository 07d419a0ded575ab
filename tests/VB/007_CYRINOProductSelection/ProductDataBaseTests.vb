Imports System.Data.SQLite
Imports CYRINO.ProductSelection

Public Class ProductDataBaseTests
    ''' <summary>
    ''' Builds ProductData/&lt;brand&gt;_sqlite.db under root from the shipped BrandDatabase.sql with one
    ''' product (PhotometryID 10) whose four files are the blobs 1 to 4.
    ''' </summary>
    Friend Shared Sub MakeBrandDB(root As String, brand As String, guid As String)
        ' The ProductData folder must exist before SQLite can create the database file inside it.
        Directory.CreateDirectory(Path.Combine(root, "ProductData"))
        ' The schema script is read from the test output folder and run as a single command.
        Dim schema As String = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BrandDatabase.sql"))
        Using c As New SQLiteConnection("Data Source=" & Path.Combine(root, "ProductData", brand & "_sqlite.db") & ";Version=3;")
            c.Open()
            Using cmd As New SQLiteCommand(schema, c)
                cmd.ExecuteNonQuery()
            End Using
            ' The brand row is one the lookup accepts; the second test lowers its Compatibility to
            ' 1 to make it rejected. One file row stores its extension as '.jpg', yet the unpacked
            ' name still ends in a single ".jpg".
            Dim sql As String = "INSERT INTO Brands VALUES (@b, '2024-01-10', '2024-01-11', 2);" &
                "INSERT INTO Structure VALUES (1, 'Down Light');" &
                "INSERT INTO Files VALUES (1, @f1, 'png', ''), (2, @f2, '.jpg', ''), (3, @f3, 'pdf', ''), (4, @f4, 'vmf', '');" &
                "INSERT INTO Photometry VALUES (10, @g, 'AB 12/3', @b, 1, 1, 2, 3, 4);"
            Using cmd As New SQLiteCommand(sql, c)
                cmd.Parameters.AddWithValue("@b", brand)
                cmd.Parameters.AddWithValue("@g", guid)
                For i As Integer = 1 To 4
                    ' Blob i is {i, 7, 7}, so each unpacked file can be told apart by its first
                    ' byte; for example, file 3 is {3, 7, 7}.
                    cmd.Parameters.AddWithValue("@f" & i, New Byte() {CByte(i), 7, 7})
                Next
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub LooksUpProductByGuidAndUnpacksItsFiles()
        ' A fresh temporary root per test keeps databases from different runs apart, and the root
        ' is deleted at the end.
        Dim root As String = Path.Combine(Path.GetTempPath(), "pdb" & Guid.NewGuid.ToString("N"))
        Dim g As String = "{6F1C2A3B-0000-4000-8000-00000000ABCD}"
        MakeBrandDB(root, "BrandA", g)
        Dim db As New ProductDataBase(root)

        Assert.Equal(10, db.GetPhotomIDByGUID("BrandA", g))
        Dim outDir As String = db.UnPackExtraFiles("BrandA", root, g, True)

        ' The product name 'AB 12/3' gives the folder AB_12_3, with the space and the slash each
        ' replaced by an underscore.
        Dim prod As String = Path.Combine(root, "PrintEditor", "Products", "AB_12_3")
        ' GetFullPath makes the separators match. The returned folder ends in a separator, which
        ' is why "/" is appended.
        Assert.Equal(Path.GetFullPath(prod & "/"), Path.GetFullPath(outDir))
        Assert.Equal(New Byte() {1, 7, 7}, File.ReadAllBytes(Path.Combine(prod, "thumbnail.png")))
        Assert.Equal(New Byte() {2, 7, 7}, File.ReadAllBytes(Path.Combine(prod, "image.jpg")))
        Assert.Equal(New Byte() {3, 7, 7}, File.ReadAllBytes(Path.Combine(prod, "specsheet.pdf")))
        Assert.Equal(New Byte() {4, 7, 7}, File.ReadAllBytes(Path.Combine(prod, "model.vmf")))

        ' A target folder that doesn't exist yet is made for the unpacked file.
        Dim newDir As String = Path.Combine(root, "new") & "/"
        ' The returned path is the folder, the name, a dot and the stored extension.
        Assert.Equal(newDir & "specsheet.pdf", db.UnPackFileAndCache(3, "specsheet", newDir, "BrandA", "Down Light", 10, False))
        Assert.Equal(New Byte() {3, 7, 7}, File.ReadAllBytes(newDir & "specsheet.pdf"))
        Directory.Delete(root, True)
    End Sub

    <Fact>
    Public Sub PaddedBrandNameFindsItsDatabaseAndAnIncompatibleOneGivesMinusOne()
        Dim root As String = Path.Combine(Path.GetTempPath(), "pdb" & Guid.NewGuid.ToString("N"))
        Dim g As String = "{6F1C2A3B-0000-4000-8000-00000000ABCE}"
        MakeBrandDB(root, "BrandA", g)
        Dim db As New ProductDataBase(root)
        ' Spaces around the brand name are ignored in the lookup.
        Assert.Equal(10, db.GetPhotomIDByGUID(" BrandA ", g))
        Assert.True(db.DBExists("BrandA"))

        ' A database below the lowest compatibility is deleted, and the lookup answers -1.
        Using c As New SQLiteConnection("Data Source=" & db.GetDBFileName("BrandA") & ";Version=3;")
            c.Open()
            Call New SQLiteCommand("UPDATE Brands SET Compatibility = 1", c).ExecuteNonQuery()
        End Using
        ' After the Compatibility change, the lookup answers -1 and the database file is gone.
        Assert.Equal(-1, db.GetPhotomIDByGUID("BrandA", g))
        Assert.False(db.DBExists("BrandA"))
        Directory.Delete(root, True)
    End Sub
End Class
