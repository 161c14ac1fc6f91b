''' <summary>Births, deaths and marriage licenses, each run as its button runs it, on small exports of their own.</summary>
Public Class VitalRecordsTests
    ''' <summary>
    ''' The vital-records export has no Consideration or fee columns. The trailing "|" lets rows be
    ''' appended after the header.
    ''' </summary>
    Private Const Docs As String = "DocNumber,DocType,InstrumentDate,RecordDate,RecordTime,NumPages,Remark,Book,Volume,Page,PageLetter,DocImageLink,ImageExists|"
    ''' <summary>
    ''' The mailback header ends in "|" for the same reason.
    ''' </summary>
    Private Const Mailback As String = "DocNumber,DocImageLink,ReturnName,Address1,Address2,City,State,Zip|"

    <Fact>
    Public Sub BirthBecomesDocumentRecordAndParties()
        ' The first birth has volume 00003, a mailback row and an image flag. The second has
        ' volume 00000, no mailback row and a child's name of five words.
        TestDb.Reset("Births Index_DOCS.TXT", Docs & "1998-B0001,BIRTH,19980302,19980310,1000,1,,,00003,00012,,1998B00001,Y|1998-B0002,BIRTH,19980305,19980312,1115,1,,,00000,00013,,1998B00002,N",
                     "Births Index_MBKS.TXT", Mailback & "1998-B0001,1998B00001,JANE DOE,12 ELM ST,,SPRINGFIELD,TX,79001",
                     "Births Index_NAMS.TXT", "DocImageLink,PartyType,PartyName|1998B00001,D,SMITH JOHN PAUL|1998B00001,I,SMITH MARY|1998B00001,F,SMITH PAUL|1998B00002,D,GARCIA LUIS ALBERTO DE LA|1998B00002,F,GARCIA JOSE|1998B00002,F,GARCIA ROSA",
                     "Births Index_PRPG.TXT", "DocImageLink,BirthId,BirthCounty,BirthState,BirthCity,BirthNewName|1998B00001,142-98-000101,RANDALL,TX,SPRINGFIELD,SMITH JOHN P|1998B00002,142-98-000102,RANDALL,TX,CANYON,")
        ' A page exists only for the first birth. Reset leaves chkConvVitalImages unticked, so no
        ' image is expected to be converted.
        TestDb.AddImage("Births Index/1998/1998B00001_0001.TIF")
        ' ConvertInstruments is not run here, so the BIRTH instrument is inserted directly for the
        ' births to link to.
        TestDb.Rows("INSERT INTO Instruments (InstrumentName, Code) VALUES ('BIRTH', 'BIRTH')")
        Assert.Contains("ConvertBirth finished", TestDb.RunJob("ConvertBirth"))

        ' Both births go to the Birth department. FileNumber comes from BirthId in the PRPG file,
        ' and the second birth has no mailback row, so its return fields are empty.
        Assert.Equal({"1|1998-B0001|Birth|1998-03-10 10:00:00|142-98-000101|JANE DOE|79001", "2|1998-B0002|Birth|1998-03-12 11:15:00|142-98-000102||"},
                     TestDb.Rows("SELECT d.ID, d.DocNumber, p.Name, d.RecordDateTime, d.FileNumber, d.ReturnTo, d.ReturnZip FROM Documents d JOIN Departments p ON p.ID = d.DepartmentID ORDER BY d.ID").ToArray())
        Dim notes As String = TestDb.Scalar("SELECT Notes FROM Documents WHERE ID = 1")
        ' The PRPG values that have no column of their own are written into Notes, each after a
        ' label.
        For Each note In {"BIRTH NEW NAME: SMITH JOHN P", "BIRTH COUNTY: RANDALL", "BIRTH CITY: SPRINGFIELD", "BIRTH ST: TX"}
            Assert.Contains(note, notes)
        Next
        ' Key rows keep each birth's DocImageLink under the Birth department.
        Assert.Equal({"1|1998B00001|Birth", "2|1998B00002|Birth"}, TestDb.Rows("SELECT DocID, DocumentID, Department FROM ConversionKeys ORDER BY ID").ToArray())
        ' Both births link to the inserted instrument.
        Assert.Equal("2", TestDb.Scalar("SELECT COUNT(*) FROM DocumentInstruments WHERE InstrumentId > 0"))
        Assert.Equal("2", TestDb.Scalar("SELECT COUNT(*) FROM EventLogs"))
        Assert.Equal("1|Birth|JOHN|PAUL|SMITH|RANDALL|SPRINGFIELD|SMITH MARY|SMITH PAUL",
                     TestDb.Scalar("SELECT DocID, RecordType, FirstName, MiddleName, LastName, County, City, MotherName, FatherName FROM BirthAndDeath WHERE DocID = 1"))
        Assert.Equal({"SMITH JOHN PAUL|1|1", "SMITH MARY|2|1", "SMITH PAUL|2|2"}, TestDb.Rows("SELECT PartyName, PartyType, SortOrder FROM Parties WHERE DocumentID = 1 ORDER BY PartyType, SortOrder").ToArray())
        ' A child's name of more than four parts is logged, and the birth is still converted.
        Assert.Equal("2|GARCIA LUIS ALBERTO DE LA", TestDb.Scalar("SELECT DocID, NewValue FROM ConversionLogs WHERE Type = 'Too_Many_Names'"))
        ' A second father's name goes to the empty mother slot.
        Assert.Equal("2|LUIS|ALBERTO DE LA|GARCIA|GARCIA ROSA|GARCIA JOSE", TestDb.Scalar("SELECT DocID, FirstName, MiddleName, LastName, MotherName, FatherName FROM BirthAndDeath WHERE DocID = 2"))
        ' The "00000" volume is no volume.
        Assert.Equal({"1|00003", "2|"}, TestDb.Rows("SELECT DocumentId, IFNULL(VolCert, '') FROM DocumentInstruments ORDER BY ID").ToArray())
        ' Vital images are converted only when asked.
        Assert.Equal("0", TestDb.Scalar("SELECT COUNT(*) FROM Images"))
    End Sub

    <Fact>
    Public Sub DeathBecomesDocumentRecordAndParty()
        ' The second death has X rows both before and after its D row, no mailback row, and a
        ' birth date written as year, month and day.
        TestDb.Reset("Deaths Index_DOCS.TXT", Docs & "2001-D0001,DEATH,20010220,20010301,0930,1,,,00007,00101,,2001D00001,Y|2001-D0002,DEATH,20010401,20010405,1400,1,,,00000,00102,,2001D00002,Y",
                     "Deaths Index_MBKS.TXT", Mailback & "2001-D0001,2001D00001,SPRINGFIELD FUNERAL HOME,400 OAK AVE,,SPRINGFIELD,TX,79001",
                     "Deaths Index_NAMS.TXT", "DocImageLink,PartyType,PartyName|2001D00001,D,SMITH ROBERT LEE|2001D00002,X,JONES ANN|2001D00002,D,JONES MARTHA|2001D00002,X,JONES BOB",
                     "Deaths Index_PRPG.TXT", "DocImageLink,DeathId,DeathCounty,DeathBirthDate,DeathState,DeathCity,DeathAmendFiled,DeathAmendVol,DeathAmendPage|2001D00001,142-01-000050,RANDALL,1/5/1920,TX,SPRINGFIELD,Y,00008,00020|2001D00002,142-01-000051,RANDALL,19350730,TX,CANYON,,,")
        ' Only the first death's page exists, although both rows are flagged Y.
        TestDb.AddImage("Deaths Index/2001/2001D00001_0001.TIF")
        ' Vital images are converted only when this box is ticked.
        TestDb.Form.chkConvVitalImages.Checked = True
        Assert.Contains("ConvertDeath finished", TestDb.RunJob("ConvertDeath"))

        Assert.Equal({"1|2001-D0001|Death|SPRINGFIELD FUNERAL HOME", "2|2001-D0002|Death|"},
                     TestDb.Rows("SELECT d.ID, d.DocNumber, p.Name, d.ReturnTo FROM Documents d JOIN Departments p ON p.ID = d.DepartmentID ORDER BY d.ID").ToArray())
        Dim notes As String = TestDb.Scalar("SELECT Notes FROM Documents WHERE ID = 1")
        ' The death's PRPG values, including the amendment volume and page, are written into
        ' Notes.
        For Each part In {"1/5/1920", "RANDALL", "SPRINGFIELD", "TX", "00008", "00020"}
            Assert.Contains(part, notes)
        Next
        Assert.Equal("1|2001D00001|Death", TestDb.Scalar("SELECT DocID, DocumentID, Department FROM ConversionKeys WHERE DocID = 1"))
        ' DeathDate comes from the export's InstrumentDate. BirthDate comes from "1/5/1920" read
        ' month first.
        Assert.Equal("1|Death|ROBERT|LEE|SMITH|2001-02-20 00:00:00|1920-01-05 00:00:00",
                     TestDb.Scalar("SELECT DocID, RecordType, FirstName, MiddleName, LastName, DeathDate, BirthDate FROM BirthAndDeath WHERE DocID = 1"))
        ' A death stores one party, the deceased, as type 1.
        Assert.Equal("SMITH ROBERT LEE|1|1", TestDb.Scalar("SELECT PartyName, PartyType, SortOrder FROM Parties WHERE DocumentID = 1"))
        ' Other party rows, before or after the deceased's, are logged with the deceased's name.
        Assert.Equal("2|MARTHA|JONES", TestDb.Scalar("SELECT DocID, FirstName, LastName FROM BirthAndDeath WHERE DocID = 2"))
        ' A single log row for DocID 2 names both of the other parties.
        Assert.Contains(TestDb.Rows("SELECT DocID, Exception FROM ConversionLogs"), Function(l) l.StartsWith("2|") AndAlso l.Contains("JONES ANN") AndAlso l.Contains("JONES BOB"))
        ' Volume 00000 is stored as no volume, while 00007 is kept as written.
        Assert.Equal({"1|00007", "2|"}, TestDb.Rows("SELECT DocumentId, IFNULL(VolCert, '') FROM DocumentInstruments ORDER BY ID").ToArray())
        ' An unreadable birth date is logged; the death is still converted.
        Assert.Contains(TestDb.Rows("SELECT DocID, Comment FROM ConversionLogs"), Function(l) l.StartsWith("2|") AndAlso l.Contains("Invalid Birth Date"))
        ' With vital images asked for, the page found is copied and registered; the missing one is logged.
        Assert.Equal("1|1|2001-D0001-0001.tif", TestDb.Scalar("SELECT DocID, PageNumber, FileName FROM Images"))
        ' The second death's missing page is logged against its own DocID.
        Assert.Equal("2", TestDb.Scalar("SELECT DocID FROM ConversionLogs WHERE Type = 'File_Not_Found'"))
    End Sub

    <Fact>
    Public Sub MarriageLicenseBecomesDocumentLicenseAndParties()
        ' The marriage export adds LicenseNumber and MarriageDate columns. A 00000 volume and a
        ' 60.00 fee are also present.
        TestDb.Reset("Marriages_DOCS.TXT", "DocNumber,LicenseNumber,DocType,RecordDate,RecordTime,MarriageDate,NumPages,Remark,Fee1,Fee2,Fee3,Fee4,Fee5,Book,Volume,Page,PageLetter,DocImageLink,ImageExists|1999-M0001,ML-1999-0001,MARRIAGE LICENSE,19990601,1030,19990612,1,,60.00,,,,,,00000,00200,,1999M00001,Y",
                     "Marriages_MBKS.TXT", Mailback & "1999-M0001,1999M00001,MR AND MRS DAVID BROWN,22 PINE ST,,SPRINGFIELD,TX,79001",
                     "Marriages_NAMS.TXT", "DocImageLink,PartyType,PartyName|1999M00001,D,BROWN DAVID MICHAEL JR|1999M00001,I,WHITE SUSAN KAY|1999M00001,I,GREEN ANN",
                     "Marriages_PRPG.TXT", "DocImageLink,PropertyDescription|1999M00001,FIRST METHODIST CHURCH")
        Assert.Contains("ConvertMarriageLicenses finished", TestDb.RunJob("ConvertMarriageLicenses"))

        ' Documents.DocNumber holds the license number, not the export's DocNumber.
        Assert.Equal("1|ML-1999-0001|Marriage", TestDb.Scalar("SELECT d.ID, d.DocNumber, p.Name FROM Documents d JOIN Departments p ON p.ID = d.DepartmentID"))
        ' The key row still maps the document to its DocImageLink.
        Assert.Equal("1|1999M00001|Marriage", TestDb.Scalar("SELECT DocID, DocumentID, Department FROM ConversionKeys"))
        ' Page keeps its leading zeros, and the 00000 volume is stored as none.
        Assert.Equal("00200|", TestDb.Scalar("SELECT Page, IFNULL(VolCert, '') FROM DocumentInstruments"))
        Assert.Equal("1", TestDb.Scalar("SELECT COUNT(*) FROM EventLogs"))
        ' MailToState is compared against the ID of the States row for TX, not the code itself.
        Dim state As String = TestDb.Scalar("SELECT ID FROM States WHERE Code = 'TX'")
        ' The license takes its mailing address from the mailback row and its MarriageDate from
        ' the export column.
        Assert.Equal("ML-1999-0001|1|1999-06-12 00:00:00|22 PINE ST|SPRINGFIELD|" & state & "|79001",
                     TestDb.Scalar("SELECT LicenseNumber, DocID, MarriageDate, MailToStreet, MailToCity, MailToState, MailToZip FROM MarriageLicenses"))
        Assert.Equal({"BROWN DAVID MICHAEL JR|1", "WHITE SUSAN KAY|2"}, TestDb.Rows("SELECT PartyName, PartyType FROM Parties ORDER BY PartyType").ToArray())
        ' Marriage party names split into last, first and middle, and a trailing JR goes to
        ' Suffix. Type matches the party type.
        Assert.Equal({"1|DAVID|MICHAEL|BROWN|JR", "2|SUSAN|KAY|WHITE|"},
                     TestDb.Rows("SELECT Type, FirstName, MiddleName, LastName, Suffix FROM MarriageParties ORDER BY Type").ToArray())
        Assert.Contains(TestDb.Rows("SELECT NewValue || Comment FROM ConversionLogs"), Function(l) l.Contains("GREEN ANN"))
    End Sub
End Class
