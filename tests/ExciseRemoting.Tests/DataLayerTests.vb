Imports FENRIZA.Excise.Remoting
Imports Xunit

' Through the seeded database, as the site opens it (ExciseWebGlobal.CreateRemoteObject).
<Collection("Database")>
Public Class DataLayerTests

    ''' <summary>
    ''' Every test here builds its objects on this one data layer, opened with the fixture's
    ''' connection string.
    ''' </summary>
    Private ReadOnly _dl As New ExciseDataLayer(True, DatabaseFixture.ConnectionString)

    <Fact>
    Public Sub GeneratedClass_LoadSaveReloadDelete()
        Dim item As New cCommunity(_dl.DataBase, _dl.Globals)
        item.Name = "Round Trip"
        item.CommunityCode = "RT"
        Assert.True(item.Save() > 0)
        Dim id As Integer = item.ID

        Dim again As New cCommunity(_dl.DataBase, _dl.Globals)
        ' Load answers 1 when the row is found; the same call answers 0 once the row has been
        ' deleted.
        Assert.Equal(1, again.Load(id))
        Assert.Equal("Round Trip", again.Name)
        Assert.False(again.IsDirty)

        again.Name = "Changed"
        ' Only a change after Load marks the field; the freshly loaded object was not dirty.
        Assert.True(again.HasFieldChanged("Name"))
        again.Save()
        Dim third As New cCommunity(_dl.DataBase, _dl.Globals)
        third.Load(id)
        Assert.Equal("Changed", third.Name)

        third.Delete(True)
        Assert.Equal(0, New cCommunity(_dl.DataBase, _dl.Globals).Load(id))
    End Sub

    <Fact>
    Public Sub StoredPdf_GetsAThumbnail()
        ' The image row is saved first, with its source, before any blob is stored on it.
        Dim img As New cImage(_dl.DataBase, _dl.Globals)
        img.SourceTable = "tblAccount"
        img.SourceID = 1
        img.Save()
        ' A minimal one-page PDF whose MediaBox is 612 by 792 points.
        Dim pdf As Byte() = Text.Encoding.ASCII.GetBytes(
            "%PDF-1.4" & vbLf & "1 0 obj << /Type /Catalog /Pages 2 0 R >> endobj" & vbLf &
            "2 0 obj << /Type /Pages /Kids [3 0 R] /Count 1 >> endobj" & vbLf &
            "3 0 obj << /Type /Page /Parent 2 0 R /MediaBox [0 0 612 792] >> endobj" & vbLf &
            "trailer << /Root 1 0 R >>" & vbLf & "%%EOF")
        Assert.True(img.SaveImageBlob(pdf, "PDF"))

        ' The thumbnail comes back at 150 by 200 pixels, whatever the page size.
        Dim thumb As Byte() = img.GetThumbnailBytes()
        Using bmp As New Drawing.Bitmap(New IO.MemoryStream(thumb))
            Assert.Equal(150, bmp.Width)
            Assert.Equal(200, bmp.Height)
        End Using
        ' The thumbnail is kept: the second call reads it back.
        Assert.Equal(thumb, img.GetThumbnailBytes())
        img.Delete(True)
    End Sub

End Class
