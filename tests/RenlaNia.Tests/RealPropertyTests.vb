''' <summary>The real-property jobs, each run as its button runs it, on small exports of their own.</summary>
Public Class RealPropertyTests
    Private Const Header As String = "DocNumber,DocType,InstrumentDate,RecordDate,RecordTime,NumPages,Remark,Consideration,Fee1,Fee2,Fee3,Fee4,Fee5,Book,Volume,Page,PageLetter,DocImageLink,ImageExists"
    ''' <summary>
    ''' Fee1 to Fee5 are 10.00, 2.50, N/A, empty and 1.00, and the documents test expects Paid 13.5
    ''' (10.00 + 2.50 + 1.00), so the unreadable and empty fees add nothing. The all-zero
    ''' InstrumentDate is expected to leave DocumentDate empty, and Page 345 with PageLetter A to be
    ''' stored as "345A".
    ''' </summary>
    Private Const Deed As String = "2001-000002,DEED,00000000,20010315,1430,2,Corrected,1500.00,10.00,2.50,N/A,,1.00,12,00000,345,A,2001000002,Y"
    ''' <summary>
    ''' The release has a real instrument date, no fees and ImageExists N. Its DocNumber sorts
    ''' before the deed's, so it is stored as ID 1 and the deed as ID 2.
    ''' </summary>
    Private Const Release As String = "2001-000001,RELEASE,20010301,20010310,0900,1,,,,,,,,13,00000,00000,,2001000001,N"

    ''' <summary>Instruments, then the documents of the given rows in add mode.</summary>
    Private Shared Sub LoadDocuments(ByVal ParamArray extra As String())
        ' File names and texts alternate, so extra must come as name/text pairs. A "|" stands for
        ' a line break, which TestDb.Reset turns into CRLF before the export is loaded.
        Dim files As New List(Of String) From {"Real Property_DOCS.TXT", Header & "|" & Deed & "|" & Release}
        files.AddRange(extra)
        TestDb.Reset(files.ToArray())
        ' Instruments are converted first because the documents job links each document to an
        ' instrument by its DocType code.
        TestDb.RunJob("ConvertInstruments")
        ' Reset ticks radAddDocs, so this run adds documents rather than updating them.
        Assert.Contains("ConvertDocuments finished", TestDb.RunJob("ConvertDocuments"))
    End Sub

    <Fact>
    Public Sub DocumentsAreAddedWithKeyInstrumentEventLogReceiptAndFee()
        ' Two rows are added to the shared pair: 2001-000003, whose record date "2001X315" cannot
        ' be read, and 2001-000004 of type WILL.
        TestDb.Reset("Real Property_DOCS.TXT", Header & "|" & Deed & "|" & Release & "|2001-000003,DEED,00000000,2001X315,1430,1,,,5.00,,,,,,,,,2001000003,N|2001-000004,WILL,00000000,20010316,1000,1,,,,,,,,,,,,2001000004,N")
        TestDb.RunJob("ConvertInstruments")
        ' Deleting WILL after instruments are converted leaves one document with a type that has
        ' no instrument. The assertions below expect it to be stored as ID 3 and its code logged.
        TestDb.Rows("DELETE FROM Instruments WHERE Code = 'WILL'")
        Assert.Contains("ConvertDocuments finished", TestDb.RunJob("ConvertDocuments"))

        ' In DocNumber order; the row with an unreadable record date is not stored.
        Assert.Equal({"1|2001-000001|1|2001-03-01 00:00:00|2001-03-10 09:00:00|1|0|",
                      "2|2001-000002|1||2001-03-15 14:30:00|2|13.5|Corrected",
                      "3|2001-000004|1||2001-03-16 10:00:00|1|0|"},
                     TestDb.Rows("SELECT ID, DocNumber, DepartmentID, DocumentDate, RecordDateTime, Pages, Paid, Notes FROM Documents ORDER BY ID").ToArray())
        ' The export's "1500.00" reads back as 1500.
        Assert.Equal("1500", TestDb.Scalar("SELECT Consideration FROM Documents WHERE ID = 2"))
        ' Each stored document gets one key row that maps its new ID to its DocImageLink, all
        ' under department OPR. The unreadable row gets none.
        Assert.Equal({"1|2001000001|OPR", "2|2001000002|OPR", "3|2001000004|OPR"}, TestDb.Rows("SELECT DocID, DocumentID, Department FROM ConversionKeys ORDER BY ID").ToArray())
        ' The deed links to the DEED instrument with book 12, and its Page and PageLetter are
        ' joined into one value.
        Assert.Equal("2|DEED|12|345A", TestDb.Scalar("SELECT d.DocumentId, i.Code, d.Book, d.Page FROM DocumentInstruments d JOIN Instruments i ON i.ID = d.InstrumentId WHERE d.DocumentId = 2"))
        ' There is one event log per stored document, so three.
        Assert.Equal("3", TestDb.Scalar("SELECT COUNT(*) FROM EventLogs"))

        ' Only the document with fees gets a receipt and a fee row.
        Assert.Equal("1|CO000001|13.5", TestDb.Scalar("SELECT ID, ReceiptNumber, Amount FROM Receipts"))
        ' The deed's document row points to the receipt made for its 13.5 in fees.
        Assert.Equal("1", TestDb.Scalar("SELECT ReceiptID FROM Documents WHERE ID = 2"))
        ' A single fee row carries the same receipt, document and department IDs and the full
        ' 13.5.
        Assert.Equal("1|2|1|13.5", TestDb.Scalar("SELECT ReceiptID, DocID, DepartmentID, Amount FROM Fees"))

        ' The unreadable record date and the unknown type are logged.
        Assert.Contains(TestDb.Rows("SELECT OriginalValue FROM ConversionLogs"), Function(v) v.Contains("2001X315"))
        ' The log row for the missing type carries DocID 3, so the document is stored before its
        ' unknown type is logged.
        Assert.Contains(TestDb.Rows("SELECT OriginalValue FROM ConversionLogs WHERE DocID = 3"), Function(v) v.Contains("WILL"))
    End Sub

    <Fact>
    Public Sub UpdateModeChangesOnlyDocumentsThatExist()
        ' The load runs in add mode first, so the update below has a stored deed (ID 2) to change.
        LoadDocuments()
        ' The export now carries a changed deed, and a document that was never added.
        TestDb.Run("load-export.sh", WriteExport("Real Property_DOCS.TXT", Header & "|2001-000002,RELEASE,20010101,20010316,0800,3,Updated,,20.00,,,,,14,00000,7,,2001000002,Y|2001-000099,DEED,00000000,20010316,0800,1,,,,,,,,,,,,2001000099,N"), TestDb.Work & "/source.db")
        ' In update mode an export row whose DocNumber matches a stored document overwrites it.
        ' 2001-000099 matches none and must not be added.
        TestDb.Form.radUpdateDocs.Checked = True
        Assert.Contains("ConvertDocuments finished", TestDb.RunJob("ConvertDocuments"))

        ' The count stays at the two documents that were added.
        Assert.Equal("2", TestDb.Scalar("SELECT COUNT(*) FROM Documents"))
        ' Record time, pages and remark are replaced. DocumentDate is now filled because the new
        ' InstrumentDate is a real date.
        Assert.Equal("2001-03-16 08:00:00|3|Updated|2001-01-01 00:00:00", TestDb.Scalar("SELECT RecordDateTime, Pages, Notes, DocumentDate FROM Documents WHERE DocNumber = '2001-000002'"))
        ' The instrument link switches to RELEASE, with book 14 and page 7 and no letter.
        Assert.Equal("RELEASE|14|7", TestDb.Scalar("SELECT i.Code, d.Book, d.Page FROM DocumentInstruments d JOIN Instruments i ON i.ID = d.InstrumentId WHERE d.DocumentId = 2"))
        ' The new Fee1 of 20.00 appears as a receipt item and as a transaction on the same
        ' receipt.
        Assert.Equal("20|20", TestDb.Scalar("SELECT r.Amount, t.Amount FROM ReceiptItems r JOIN Transactions t ON t.ReceiptID = r.ReceiptID"))
        ' No second receipt is made by the update.
        Assert.Equal("1", TestDb.Scalar("SELECT COUNT(*) FROM Receipts"))
    End Sub

    <Fact>
    Public Sub MailbackFillsTheReturnAddressOfTheLinkedDocument()
        ' Mailback rows find their document by DocImageLink. The second row's link, 2001000077,
        ' matches no stored document.
        LoadDocuments("Real Property_MBKS.TXT", "DocNumber,DocImageLink,ReturnName,Address1,Address2,City,State,Zip|2001-000002,2001000002,JOHN SMITH,100 MAIN ST,SUITE 2,SPRINGFIELD,TX,79001|2001-000077,2001000077,NOBODY,1 A ST,,X,TX,79001")
        Assert.Contains("ConvertMailback finished", TestDb.RunJob("ConvertMailback"))
        Assert.Equal("JOHN SMITH|100 MAIN ST|SUITE 2|SPRINGFIELD|TX|79001", TestDb.Scalar("SELECT ReturnTo, ReturnAdd1, ReturnAdd2, ReturnCity, ReturnState, ReturnZip FROM Documents WHERE ID = 2"))
        ' The release has no mailback row, so its six return fields stay empty and join as five
        ' bars.
        Assert.Equal("|||||", TestDb.Scalar("SELECT ReturnTo, ReturnAdd1, ReturnAdd2, ReturnCity, ReturnState, ReturnZip FROM Documents WHERE ID = 1"))
        Assert.Equal("1", TestDb.Scalar("SELECT COUNT(*) FROM ConversionLogs WHERE Comment LIKE '%updating document%'"))
    End Sub

    <Fact>
    Public Sub PartiesAreGrantorsOrGranteesSortedPerDocumentAndType()
        LoadDocuments("Real Property_NAMS.TXT", "DocImageLink,PartyType,PartyName|2001000002,D,DOE JANE|2001000002,I,SMITH JOHN|2001000002,D,DOE JOHN|2001000001,R,BANK|2001000077,D,NOBODY")
        Assert.Contains("ConvertDocumentParties finished", TestDb.RunJob("ConvertDocumentParties"))
        Assert.Equal({"1|BANK|2|1", "2|DOE JANE|1|1", "2|DOE JOHN|1|2", "2|SMITH JOHN|2|1"},
                     TestDb.Rows("SELECT DocumentID, PartyName, PartyType, SortOrder FROM Parties ORDER BY DocumentID, PartyName").ToArray())
    End Sub

    <Fact>
    Public Sub LegalsAreSortedPerDocumentAndEmptyOnesSkipped()
        ' The deed has two descriptions and the release has one empty description.
        LoadDocuments("Real Property_PRPG.TXT", "DocImageLink,PropertyDescription|2001000002,LOT 1|2001000002,LOT 2|2001000001,")
        Assert.Contains("ConvertDocumentLegals finished", TestDb.RunJob("ConvertDocumentLegals"))
        ' LegalSort numbers each document's legals from 1 in file order. The release's empty
        ' description adds no row.
        Assert.Equal({"2|LOT 1|1", "2|LOT 2|2"}, TestDb.Rows("SELECT DocID, Notes, LegalSort FROM Legals ORDER BY ID").ToArray())
    End Sub

    <Fact>
    Public Sub PageImagesAreCopiedRegisteredAndCounted()
        LoadDocuments()
        ' Only the deed's two pages exist on disk, named DocImageLink_NNNN.TIF under department
        ' and year.
        TestDb.AddImage("Real Property/2001/2001000002_0001.TIF")
        TestDb.AddImage("Real Property/2001/2001000002_0002.TIF")
        ' Pages is zeroed so that the 2 asserted later can only come from the pages the image job
        ' finds.
        TestDb.Rows("UPDATE Documents SET Pages = 0")
        ' The release is flagged with images now, but has none on disk.
        TestDb.Run("load-export.sh", WriteExport("Real Property_DOCS.TXT", Header & "|" & Deed & "|" & Release.Replace(",N", ",Y")), TestDb.Work & "/source.db")
        ' Reset ticked radCopy, so the job copies the images rather than moving them.
        Assert.Contains("ConvertImages finished", TestDb.RunJob("ConvertImages"))

        ' The target folder is department, year, month abbreviation and day, taken from the deed's
        ' record date of 15 March 2001. The month is formatted the same way here so the expected
        ' path matches under any culture.
        Dim folder As String = "Real Property\2001\" & New Date(2001, 3, 15).ToString("MMM") & "\15"
        ' Each copied page is renamed DocNumber-NNNN.tif and registered with its page number and
        ' relative folder.
        Assert.Equal({"2|1|2001-000002-0001.tif|" & folder, "2|2|2001-000002-0002.tif|" & folder},
                     TestDb.Rows("SELECT DocID, PageNumber, FileName, RelativePath FROM Images ORDER BY PageNumber").ToArray())
        ' The copy lands under resources/Images, with the stored backslashes read as folder
        ' separators.
        Assert.True(File.Exists(TestDb.Work & "/resources/Images/" & folder.Replace("\", "/") & "/2001-000002-0002.tif"))
        ' The source page is still in place after copying.
        Assert.True(File.Exists(TestDb.Images & "/Real Property/2001/2001000002_0001.TIF"))
        ' Pages is recounted to the two pages found.
        Assert.Equal("2", TestDb.Scalar("SELECT Pages FROM Documents WHERE ID = 2"))
        ' For the release, the first page the job looks for is its DocImageLink with _0001.TIF.
        ' That name is logged against DocID 1.
        Assert.Equal("1|2001000001_0001.TIF", TestDb.Scalar("SELECT DocID, OriginalValue FROM ConversionLogs WHERE Type = 'File_Not_Found'"))
    End Sub

    ''' <summary>
    ''' Writes into export2, apart from the folder Reset made. The tests pass the returned folder to
    ''' load-export.sh to reload source.db before the next job runs.
    ''' </summary>
    Private Shared Function WriteExport(ByVal name As String, ByVal text As String) As String
        Dim folder As String = TestDb.Work & "/export2"
        Directory.CreateDirectory(folder)
        File.WriteAllText(Path.Combine(folder, name), text.Replace("|", vbCrLf))
        Return folder
    End Function
End Class
