''' <summary>The historical index, the sections that name no source table, and cancelling a run.</summary>
Public Class RunControlTests
    ''' <summary>
    ''' A one-row documents export gives the documents job something to store after the failing
    ''' sections.
    ''' </summary>
    Private Const Docs As String = "DocNumber,DocType,InstrumentDate,RecordDate,RecordTime,NumPages,Remark,Consideration,Fee1,Fee2,Fee3,Fee4,Fee5,Book,Volume,Page,PageLetter,DocImageLink,ImageExists|2001-000001,DEED,00000000,20010310,0900,1,,,,,,,,,,,,2001000001,N"

    <Fact>
    Public Sub HistoricalIndexStoresFoldersOnceAndCopiesItsImages()
        TestDb.Reset()
        Dim csv As String = TestDb.Work & "/tblNewIndex.csv"
        ' The rows are two pages in one folder, a missing image in a second folder, a path with a
        ' doubled backslash, and a row with an empty path.
        File.WriteAllText(csv, "ImagePath,ImageFileName,PageNumber" & vbCrLf &
                          """Index Books\Grantor 1890-1900"",p1.tif,1" & vbCrLf &
                          """Index Books\Grantor 1890-1900"",p2.tif,2" & vbCrLf &
                          """Index Books\Grantee 1890-1900"",missing.tif,1" & vbCrLf &
                          """Index Books\\Grantor 1890-1900"",p3.tif,3" & vbCrLf &
                          ",root.tif,1" & vbCrLf)
        ' The index is loaded into historical.db, apart from the source.db used by the other jobs.
        TestDb.Run("load-export.sh", csv, TestDb.Work & "/historical.db")
        TestDb.AddImage("Index Books/Grantor 1890-1900/p1.tif")
        TestDb.AddImage("Index Books/Grantor 1890-1900/p2.tif")
        TestDb.AddImage("Index Books/Grantor 1890-1900/p3.tif")
        TestDb.AddImage("root.tif")
        Assert.Contains("ConvertHistoricalIndex finished", TestDb.RunJob("ConvertHistoricalIndex"))

        ' Each folder is stored once. "Index Books" is a root, shown as parent 0 through IFNULL,
        ' and both subfolders hang under it even though the first path repeats.
        Assert.Equal({"1|Index Books|0", "2|Grantor 1890-1900|1", "3|Grantee 1890-1900|1"},
                     TestDb.Rows("SELECT ID, Name, IFNULL(ParentID, 0) FROM HistoricalIndexListings ORDER BY ID").ToArray())
        ' An empty path segment adds no folder; an image whose path names none is not listed.
        Assert.Equal({"2|0001.tif|1", "2|0002.tif|2", "2|0004.tif|3"}, TestDb.Rows("SELECT IndexListingID, FileName, PageNumber FROM HistoricalIndexImages ORDER BY ID").ToArray())
        ' Images are renamed with a running four-digit number across all rows that have a folder.
        ' The missing image uses 0003, so p3 becomes 0004.
        Dim target As String = TestDb.Work & "/resources/Images/Historical Index/Index Books/Grantor 1890-1900/"
        Assert.True(File.Exists(target & "0001.tif") AndAlso File.Exists(target & "0002.tif"))
        ' The missing source image is neither copied nor listed.
        Assert.False(File.Exists(TestDb.Work & "/resources/Images/Historical Index/Index Books/Grantee 1890-1900/0003.tif"))
    End Sub

    <Fact>
    Public Sub SectionWithNoSourceTableLogsItsFailureAndTheNextRuns()
        TestDb.Reset("Real Property_DOCS.TXT", Docs)
        ' The export has no source table for these three sections. Each run is expected to write
        ' "failed: " to the log instead of throwing out of RunConversion.
        For Each name In {"ConvertSubdivisions", "ConvertCustomers", "ConvertBookVault"}
            Assert.Contains(name & " failed: ", TestDb.RunJob(name))
        Next
        ' A failed section does not keep a later job from running.
        Assert.Contains("ConvertDocuments finished", TestDb.RunJob("ConvertDocuments"))
        Assert.Equal("2001-000001", TestDb.Scalar("SELECT DocNumber FROM Documents"))
    End Sub

    <Fact>
    Public Sub TickedCancelStopsTheRunBeforeItsFirstRow()
        TestDb.Reset("Real Property_DOCS.TXT", Docs)
        ' With cancel ticked before the run, the job logs Cancelled, still logs that it finished,
        ' and stores no document.
        TestDb.Form.CheckBoxCencel.Checked = True
        Dim log As String = TestDb.RunJob("ConvertDocuments")
        Assert.Contains("Cancelled", log)
        Assert.Contains("ConvertDocuments finished", log)
        Assert.Equal("0", TestDb.Scalar("SELECT COUNT(*) FROM Documents"))
    End Sub
End Class
