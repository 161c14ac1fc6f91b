''' <summary>
''' Checks that ConvertInstruments builds the instrument list from all six kinds of DOCS export.
''' </summary>
Public Class InstrumentsTests
    <Fact>
    Public Sub OneInstrumentPerDistinctTypeInEachDocsFile()
        TestDb.Reset("Real Property_DOCS.TXT", "DocNumber,DocType|1,DEED|2,DEED|3,|4,MTG",
                     "Births Index_DOCS.TXT", "DocNumber,DocType|1,BIRTH",
                     "Deaths Index_DOCS.TXT", "DocNumber,DocType|1,DEATH",
                     "Brands_DOCS.TXT", "DocNumber,DocType|1,BRAND",
                     "Marriages_DOCS.TXT", "DocNumber,DocType|1,ML",
                     "Elections_DOCS.TXT", "DocNumber,DocType|1,ELEC")
        Dim log As String = TestDb.RunJob("ConvertInstruments")
        Assert.Contains("ConvertInstruments finished", log)
        ' DEED appears once despite two rows, and the blank DocType of row 3 adds nothing, so nine
        ' rows give seven codes.
        Assert.Equal({"BIRTH", "BRAND", "DEATH", "DEED", "ELEC", "ML", "MTG"},
                     TestDb.Rows("SELECT Code FROM Instruments ORDER BY Code").ToArray())
    End Sub
End Class
