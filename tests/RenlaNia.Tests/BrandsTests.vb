''' <summary>The brand jobs, each run as its button runs it, on a small export of their own.</summary>
Public Class BrandsTests
    ''' <summary>
    ''' Builds the brand export that every test here shares, a DOCS file and an MBKS file. Any extra
    ''' file a test passes is appended as a name followed by its contents, so each test adds only
    ''' the file its own job reads.
    ''' </summary>
    Private Shared Sub LoadBrands(ByVal ParamArray extra As String())
        Dim files As New List(Of String) From {
            "Brands_DOCS.TXT", "DocNumber,DocType,InstrumentDate,RecordDate,RecordTime,NumPages,Remark,Book,Volume,Page,PageLetter,DocImageLink,ImageExists|2002-BR001,BRAND,20020110,20020115,0845,1,Left hip,4,00000,77,,2002BR0001,Y|2002-BR002,BRAND,20020211,20020214,1310,1,,4,00000,78,,2002BR0002,N",
            "Brands_MBKS.TXT", "DocNumber,DocImageLink,ReturnName,Address1,Address2,City,State,Zip|2002-BR001,2002BR0001,LAZY K RANCH,RR 2 BOX 14,,CANYON,TX,79015"}
        files.AddRange(extra)
        TestDb.Reset(files.ToArray())
        ' Gives BRAND a matching instrument code, so the DocumentInstruments count below sees both
        ' documents linked with an id above zero.
        TestDb.Rows("INSERT INTO Instruments (InstrumentName, Code) VALUES ('BRAND', 'BRAND')")
    End Sub

    <Fact>
    Public Sub BrandBecomesDocumentWithAnimalTypeAndImages()
        LoadBrands()
        TestDb.AddImage("Brands/2002/2002BR0001_0001.TIF")
        ' Ticking the box makes ConvertBrands copy images too. Only 2002BR0001 gets a file, so a
        ' single Images row is expected.
        TestDb.Form.chkConvVitalImages.Checked = True
        Assert.Contains("ConvertBrands finished", TestDb.RunJob("ConvertBrands"))

        ' RecordDate 20020115 with RecordTime 0845 gives 2002-01-15 08:45:00. The second brand has
        ' no MBKS row and no remark, so its last three columns are empty.
        Assert.Equal({"1|2002-BR001|Brands|2002-01-15 08:45:00|2002-01-10 00:00:00|Left hip|LAZY K RANCH|CANYON", "2|2002-BR002|Brands|2002-02-14 13:10:00|2002-02-11 00:00:00|||"},
                     TestDb.Rows("SELECT d.ID, d.DocNumber, p.Name, d.RecordDateTime, d.DocumentDate, d.Notes, d.ReturnTo, d.ReturnCity FROM Documents d JOIN Departments p ON p.ID = d.DepartmentID ORDER BY d.ID").ToArray())
        Assert.Equal({"1|2002BR0001|Brands", "2|2002BR0002|Brands"}, TestDb.Rows("SELECT DocID, DocumentID, Department FROM ConversionKeys ORDER BY ID").ToArray())
        Assert.Equal("2", TestDb.Scalar("SELECT COUNT(*) FROM DocumentInstruments WHERE InstrumentId > 0"))
        Assert.Equal("2", TestDb.Scalar("SELECT COUNT(*) FROM EventLogs"))
        Assert.Equal({"1|ANIMAL TYPE|BRAND", "2|ANIMAL TYPE|BRAND"},
                     TestDb.Rows("SELECT v.DocID, f.Name, v.FieldValue FROM CustomFieldValues v JOIN CustomFields f ON f.ID = v.FieldID ORDER BY v.DocID").ToArray())
        ' The file 2002BR0001_0001.TIF is named after the document number and page,
        ' 2002-BR001-0001.tif on page 1.
        Assert.Equal("1|1|2002-BR001-0001.tif", TestDb.Scalar("SELECT DocID, PageNumber, FileName FROM Images"))
    End Sub

    <Fact>
    Public Sub BrandPartiesAreGrantorsOrGranteesSortedPerType()
        LoadBrands("Brands_NAMS.TXT", "DocImageLink,PartyType,PartyName|2002BR0002,D,TATE WILLIAM|2002BR0002,D,TATE SARAH|2002BR0002,I,BAR T CATTLE CO")
        TestDb.RunJob("ConvertBrands")
        Assert.Contains("ConvertBrandParties finished", TestDb.RunJob("ConvertBrandParties"))
        Assert.Equal({"2|TATE WILLIAM|1|1", "2|TATE SARAH|1|2", "2|BAR T CATTLE CO|2|1"},
                     TestDb.Rows("SELECT DocumentID, PartyName, PartyType, SortOrder FROM Parties ORDER BY PartyType, SortOrder").ToArray())
    End Sub

    <Fact>
    Public Sub BrandLegalsAreLocationWhenTheyNameASideAndDescriptionOtherwise()
        LoadBrands("Brands_PRPG.TXT", "DocImageLink,PropertyDescription|2002BR0001,LAZY K ON Left HIP|2002BR0002,BAR T ON CATTLE|2002BR0002,ON THE RIGHT SHOULDER|2002BR0001,")
        TestDb.RunJob("ConvertBrands")
        Assert.Contains("ConvertBrandLegals finished", TestDb.RunJob("ConvertBrandLegals"))
        ' Left HIP and RIGHT SHOULDER name a side, in either case, and become LOCATION. BAR T ON
        ' CATTLE becomes DESCRIPTION, and the empty fourth row adds nothing.
        Assert.Equal({"1|LOCATION|LAZY K ON Left HIP", "2|DESCRIPTION|BAR T ON CATTLE", "2|LOCATION|ON THE RIGHT SHOULDER"},
                     TestDb.Rows("SELECT v.DocID, f.Name, v.FieldValue FROM CustomFieldValues v JOIN CustomFields f ON f.ID = v.FieldID JOIN CustomFieldGroups g ON g.ID = f.GroupID WHERE g.Name = 'BRANDS' AND f.Name <> 'ANIMAL TYPE' ORDER BY v.ID").ToArray())
    End Sub
End Class
