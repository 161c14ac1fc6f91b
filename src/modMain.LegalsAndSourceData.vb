' Converts source rows read over ODBC into destination records and loads whole source tables into
' lookup maps for later steps. Legal-note rows become validated legal entries, and brand-note rows
' become custom field values under the "BRANDS" group. The load functions return a dictionary
' keyed by each row's image link, where each value maps field-name constants to strings. Every
' reading loop checks the main form's cancel check box before each row and reports progress
' through a Status sized by a prior row count. The marriage and birth name loaders group rows by
' adjacency, while the death name loader merges rows by key.
Imports System.Xml
Imports System.Xml.XPath
Imports System.Data.OleDb
Imports System.Data.Odbc
Imports DocuProSecUtil
Imports ConversionStorage.Domain
Imports ConversionStorage.DataController
Imports System.Linq
Partial Module modMain

#Region " Legals "

   ''' <summary>
   ''' Turns the notes on the reader's current row into one legal entry for the matching destination
   ''' document. Rows with empty notes, or whose image link maps to no document id above zero, are
   ''' skipped without a log. Any exception is caught and logged here, so the caller's row loop goes
   ''' on to the next row.
   ''' </summary>
   Public Sub ProcessDocumentLegalRecords(ByVal odbcDataReader As OdbcDataReader, ByVal conDest As SqlClient.SqlConnection, ByVal status As Status)
      Dim legalvalidator As New LegalsValidator()
      Dim documentId As Integer = 0
      Dim instrNo As String = String.Empty
      Dim logWriter As New ConversionLogWriter(GlobalMethods.ConversionSections.Documents)
      Dim errorLogs As New List(Of ConversionStorage.Domain.ConversionLog)
      Dim log As New ConversionLog With {.ConversionSection = GlobalMethods.ConversionSections.Legals.ToString()}
      Try
         Dim notes As String = GetDataField(odbcDataReader, legalNotesField)
         If Not String.IsNullOrEmpty(notes) Then
            Dim imageLink As String = GetDataField(odbcDataReader, docImageLinkField)
            ' The image link is the join key between source rows and destination documents, and a
            ' result of 0 or less means no document matched.
            documentId = GetKeyId(conDest, imageLink)
            If documentId > 0 Then
               ' The instrument number only labels the status text and the exception log; an empty
               ' result does not stop the legal from being stored.
               instrNo = GetDocNumber(conDest, documentId, 1)
               If Not String.IsNullOrEmpty(instrNo) Then
                  log.DocNumber = instrNo
               End If
               legalvalidator.setDocID(documentId)
               legalvalidator.setNotes(notes)
               ' New legals go after the document's existing ones. For example, if getLegalSort
               ' returns 2, this legal gets sort 3. Without the +1 it would share a position with
               ' the last stored legal.
               Dim sort As Integer = getLegalSort(conDest, documentId)
               legalvalidator.setLegalSort(sort + 1)

               ' Validate reads the document id, notes and sort set just above, so those three
               ' setters must run before it.
               Dim legal = legalvalidator.Validate()
               status.UpdateStatus("Converting legals for doc " & instrNo, False)
               legals.StoreLegal(legal)
            End If
         End If
      Catch ex As Exception
         ' documentId and instrNo hold whatever was resolved before the failure, so a lookup that
         ' throws early is logged with 0 and an empty number.
         ConversionLogWriter.LogException(documentId, instrNo, ConversionSections.Legals, "Exception occurred while writing legal record", ex, EventType.Exception)
      End Try
      If errorLogs.Any Then
         ConversionLogProvider.StoreConversionLogs(errorLogs)
         errorLogs.Clear()
      End If
   End Sub

#End Region

#Region " BRANDS "

   ''' <summary>
   ''' Sends every row of the brands text table through ProcessBrandLegalRecords against the
   ''' destination connection. The query runs twice: the adapter fill only supplies the row count
   ''' for the Status total, and a reader then streams the rows. When cancel is checked the loop
   ''' stops, and rows processed before that stay stored.
   ''' </summary>
   Public Sub ConvertBrandLegals(ByVal conSrc As OdbcConnection, ByVal conDest As SqlClient.SqlConnection)
      'Get the data from the access database
      Dim cmd As New OdbcCommand
      cmd.Connection = conSrc
      Dim da As New OdbcDataAdapter
      Dim cmdDest As New SqlClient.SqlCommand
      cmdDest.Connection = conDest
      Dim dtSource As New DataTable
      Dim errorLogs As New List(Of ConversionStorage.Domain.ConversionLog)

      ' The table name is bracketed because it contains a dot, which the source would otherwise
      ' read as a qualifier.
      cmd.CommandText = "SELECT * FROM [Brands_PRPG.TXT]"
      da.SelectCommand = cmd
      da.Fill(dtSource)

      Dim totRows As Integer = dtSource.Rows.Count
      Dim myStatus As New Status(totRows)

      ' Fill has already finished with its own reader, so the same command can open a second one
      ' on the same connection.
      Dim rows As OdbcDataReader = cmd.ExecuteReader()
      While (rows.Read())
         If frmMain.CheckBoxCencel.Checked = True Then
            myStatus.UpdateMessage("Cancelled", True)
            Exit While
         Else
            myStatus.incrementCount()
         End If
         ' ProcessBrandLegalRecords catches its own exceptions, so one bad row does not end the
         ' loop.
         ProcessBrandLegalRecords(rows, conDest, myStatus)
      End While

      ' Only the reader and commands are released here; the source and destination connections
      ' stay open for the caller.
      rows.Close()
      cmd.Dispose()
      cmdDest.Dispose()

   End Sub

   ''' <summary>
   ''' Uses the same row-to-document lookup as the legal path, but stores the notes as a custom
   ''' field value on the document instead of building a legal entry.
   ''' </summary>
   Public Sub ProcessBrandLegalRecords(ByVal odbcDataReader As OdbcDataReader, ByVal conDest As SqlClient.SqlConnection, ByVal status As Status)
      Dim legalvalidator As New LegalsValidator()
      Dim documentId As Integer = 0
      Dim instrNo As String = String.Empty
      Dim logWriter As New ConversionLogWriter(GlobalMethods.ConversionSections.Documents)
      Dim errorLogs As New List(Of ConversionStorage.Domain.ConversionLog)
      Dim log As New ConversionLog With {.ConversionSection = GlobalMethods.ConversionSections.Legals.ToString()}
      Try
         Dim notes As String = GetDataField(odbcDataReader, legalNotesField)
         If Not String.IsNullOrEmpty(notes) Then
            Dim imageLink As String = GetDataField(odbcDataReader, docImageLinkField)
            documentId = GetKeyId(conDest, imageLink)
            If documentId > 0 Then
               instrNo = GetDocNumber(conDest, documentId, 2)
               If Not String.IsNullOrEmpty(instrNo) Then
                  log.DocNumber = instrNo
               End If
               legalvalidator.setDocID(documentId)

               ' The "BRANDS" group id is looked up again for every row, and its field ids are
               ' then resolved inside that group.
               Dim cfGroupID As Integer = GetCustomeFieldGroupID(conDest, "BRANDS")

               Dim cfID As Integer = 0

               ' This is a case-insensitive substring test on the whole note. For example, "Left
               ' hip" goes to LOCATION and "Circle bar" to DESCRIPTION. Any word containing LEFT
               ' or RIGHT, such as "BRIGHT", also picks LOCATION.
               If notes.ToUpper.Contains("LEFT") Or notes.ToUpper.Contains("RIGHT") Then
                  cfID = GetCustomFieldID(conDest, cfGroupID, "LOCATION")
                  Dim cfv As New ConversionStorage.Domain.CustomFieldValue
                  cfv.FieldID = cfID
                  cfv.DocID = documentId
                  ' The full note text is stored unchanged in either field, not just the matched
                  ' word.
                  cfv.FieldValue = notes
                  ConversionStorage.DataController.CustomFieldValue.StoreCustomFieldValue(cfv)
               Else
                  cfID = GetCustomFieldID(conDest, cfGroupID, "DESCRIPTION")
                  Dim cfv As New ConversionStorage.Domain.CustomFieldValue
                  cfv.FieldID = cfID
                  cfv.DocID = documentId
                  cfv.FieldValue = notes
                  ConversionStorage.DataController.CustomFieldValue.StoreCustomFieldValue(cfv)
               End If
               status.UpdateStatus("Converting locations for doc " & instrNo, False)
            End If
         End If
      Catch ex As Exception
         ConversionLogWriter.LogException(documentId, instrNo, ConversionSections.Legals, "Exception occurred while writing brand legal data", ex, EventType.Exception)
      End Try
      If errorLogs.Any Then
         ConversionLogProvider.StoreConversionLogs(errorLogs)
         errorLogs.Clear()
      End If
   End Sub

#End Region

#Region "Load Data"

   ''' <summary>
   ''' Builds one entry per source row, keyed by the row's image link. Each value holds the six
   ''' return-address fields under the same constants used to read them. The table name is
   ''' concatenated into the SQL as given. There is no catch here, so a duplicate image link throws
   ''' out of Add and ends the load in the caller.
   ''' </summary>
   Public Function loadAddressData(ByVal conSrc As OdbcConnection, ByVal mailbackTableName As String, ByVal dataType As String) As Dictionary(Of String, Dictionary(Of String, String))
      Dim returnData As New Dictionary(Of String, Dictionary(Of String, String))
      'Get the data from the access database
      Dim cmd As New OdbcCommand
      cmd.Connection = conSrc
      Dim da As New OdbcDataAdapter
      Dim dtSource As New DataTable

      cmd.CommandText = "SELECT * FROM " & mailbackTableName
      da.SelectCommand = cmd
      da.Fill(dtSource)

      Dim totRows As Integer = dtSource.Rows.Count
      Dim myStatus As New Status(totRows)

      Dim rows As OdbcDataReader = cmd.ExecuteReader()
      While (rows.Read())
         If frmMain.CheckBoxCencel.Checked = True Then
            myStatus.UpdateMessage("Cancelled", True)
            Exit While
         Else
            myStatus.incrementCount()
         End If
         ' Each row gets its own map, so stored entries never share one dictionary.
         Dim data As New Dictionary(Of String, String)
         Dim docImageLink As String = ""
         Dim returnTo As String = GetDataField(rows, returnToField)
         Dim add1 As String = GetDataField(rows, returnAdd1Field)
         Dim add2 As String = GetDataField(rows, returnAdd2Field)
         Dim city As String = GetDataField(rows, returnCityField)
         Dim state As String = GetDataField(rows, returnStateField)
         Dim zip As String = GetDataField(rows, returnZipField)
         data.Add(returnToField, returnTo)
         data.Add(returnAdd1Field, add1)
         data.Add(returnAdd2Field, add2)
         data.Add(returnCityField, city)
         data.Add(returnStateField, state)
         data.Add(returnZipField, zip)
         docImageLink = GetDataField(rows, docImageLinkField)
         ' Dictionary.Add throws ArgumentException when the image link is already a key.
         returnData.Add(docImageLink, data)
         myStatus.UpdateStatus("Loading " & dataType, False)
      End While
      rows.Close()
      cmd.Dispose()
      Return returnData
   End Function

   ''' <summary>
   ''' Collapses party rows into one entry per image link with a groom name, a bride name and, when
   ''' present, an other name. Groups close when the link changes, which is why the adjacency rule
   ''' noted below matters.
   ''' </summary>
   Public Function loadMarriageNamesData(ByVal conSrc As OdbcConnection, logs As List(Of ConversionStorage.Domain.ConversionLog), ByVal nameTable As String, ByVal dataType As String) As Dictionary(Of String, Dictionary(Of String, String))
      Dim returnData As New Dictionary(Of String, Dictionary(Of String, String))
      'Get the data from the access database
      Dim cmd As New OdbcCommand
      cmd.Connection = conSrc
      Dim da As New OdbcDataAdapter
      Dim dtSource As New DataTable

      cmd.CommandText = "SELECT * FROM " & nameTable
      da.SelectCommand = cmd
      da.Fill(dtSource)

      Dim totRows As Integer = dtSource.Rows.Count
      Dim myStatus As New Status(totRows)

      Dim rows As OdbcDataReader = cmd.ExecuteReader()
      Dim lastDocImageLink As String = ""
      Dim grooms As String = ""
      Dim brides As String = ""
      Dim others As String = ""
      ' This map is replaced before every store, so each flushed group keeps its own dictionary.
      Dim data As New Dictionary(Of String, String)
      While (rows.Read())
         If frmMain.CheckBoxCencel.Checked = True Then
            myStatus.UpdateMessage("Cancelled", True)
            Exit While
         Else
            myStatus.incrementCount()
         End If
         Dim docImageLink As String = ""
         Dim partyType As String = GetDataField(rows, sPartyTypeField)
         Dim partyName As String = GetDataField(rows, sPartyNameField)
         docImageLink = GetDataField(rows, docImageLinkField)
         ' Rows are grouped by DocImageLink in the order they are read, so all rows of one
         ' document must be adjacent. If a link shows up again later, it is added a second time
         ' and Dictionary.Add throws. The empty lastDocImageLink test stops the first row from flushing
         ' an empty group.
         If docImageLink.Equals(lastDocImageLink) = False And Not lastDocImageLink.Equals("") Then
            data = New Dictionary(Of String, String)
            data.Add(groomNameType, grooms)
            data.Add(brideNameType, brides)
            If others.Equals("") = False Then
               data.Add(otherNameType, others)
            End If
            returnData.Add(lastDocImageLink, data)
            grooms = ""
            brides = ""
            others = ""
         End If
         ' Type "D" fills the groom slot and any other type fills the bride slot. A further name
         ' of either kind goes to other, and each one overwrites the last. For example, D "A", D
         ' "B", D "C" gives groom A and other C.
         If partyType.Equals("D") Then
            If grooms.Equals("") Then
               grooms = partyName
            Else
               others = partyName
            End If
         Else
            If brides.Equals("") Then
               brides = partyName
            Else
               others = partyName
            End If
         End If
         lastDocImageLink = docImageLink
         myStatus.UpdateStatus("Loading " & dataType, False)
      End While
      ' The last group never meets a link change inside the loop, so it is flushed here. It is
      ' stored only when it has a groom, so a final group with only non-"D" rows is left out.
      ' After a cancel, the partial group read so far is still flushed.
      If grooms.Equals("") = False Then
         data = New Dictionary(Of String, String)
         data.Add(groomNameType, grooms)
         data.Add(brideNameType, brides)
         If others.Equals("") = False Then
            data.Add(otherNameType, others)
         End If
         returnData.Add(lastDocImageLink, data)
      End If
      rows.Close()
      cmd.Dispose()
      Return returnData
   End Function

   ''' <summary>
   ''' Collapses party rows into one entry per adjacent image-link group, with child, father and
   ''' mother names. When a slot is already taken it also adds an error text listing the kinds of
   ''' repeat seen.
   ''' </summary>
   Public Function loadBirthNamesData(ByVal conSrc As OdbcConnection, logs As List(Of ConversionStorage.Domain.ConversionLog), ByVal nameTable As String, ByVal dataType As String) As Dictionary(Of String, Dictionary(Of String, String))
      Dim returnData As New Dictionary(Of String, Dictionary(Of String, String))
      'Get the data from the access database
      Dim cmd As New OdbcCommand
      cmd.Connection = conSrc
      Dim da As New OdbcDataAdapter
      Dim dtSource As New DataTable
      Dim log As ConversionStorage.Domain.ConversionLog = New ConversionStorage.Domain.ConversionLog
      log.DocNumber = "Unknown"
      log.ConversionSection = GlobalMethods.ConversionSections.Birth.ToString
      cmd.CommandText = "SELECT * FROM " & nameTable
      da.SelectCommand = cmd
      da.Fill(dtSource)

      Dim totRows As Integer = dtSource.Rows.Count
      Dim myStatus As New Status(totRows)

      Dim rows As OdbcDataReader = cmd.ExecuteReader()
      Dim lastDocImageLink As String = ""
      Dim child As String = ""
      Dim father As String = ""
      Dim mother As String = ""
      Dim errorMessage As String = ""
      Dim data As New Dictionary(Of String, String)
      While (rows.Read())
         If frmMain.CheckBoxCencel.Checked = True Then
            myStatus.UpdateMessage("Cancelled", True)
            Exit While
         Else
            myStatus.incrementCount()
         End If
         Dim docImageLink As String = ""
         Dim partyType As String = GetDataField(rows, sPartyTypeField)
         Dim partyName As String = GetDataField(rows, sPartyNameField)
         docImageLink = GetDataField(rows, docImageLinkField)
         If docImageLink.Equals(lastDocImageLink) = False And Not lastDocImageLink.Equals("") Then
            data = New Dictionary(Of String, String)
            data.Add(birthChildName, child)
            data.Add(birthFatherName, father)
            data.Add(birthMotherName, mother)
            If errorMessage.Equals("") = False Then
               data.Add(errorMessageField, errorMessage)
            End If
            returnData.Add(lastDocImageLink, data)
            child = ""
            father = ""
            mother = ""
            errorMessage = ""
         End If
         ' "D" fills child, "I" fills mother and any other type fills father. A repeat falls into
         ' another empty slot and records an error. For example, D "Ann", D "Bea", X "Carl" gives
         ' child Ann, mother Bea, father Carl and error "Multiple Child Names".
         If partyType.Equals("D") Then
            If child.Equals("") Then
               child = partyName
            Else
               If mother.Equals("") Then
                  mother = partyName
               End If
               If errorMessage.Equals("") Then
                  errorMessage = "Multiple Child Names"
               Else
                  ' Each repeat appends its text after a space, so two extra children give
                  ' "Multiple Child Names Multiple Child Names".
                  errorMessage = errorMessage & " Multiple Child Names"
               End If
            End If
         ElseIf partyType.Equals("I") Then
            If mother.Equals("") Then
               mother = partyName
            Else
               If father.Equals("") Then
                  father = partyName
               End If
               If errorMessage.Equals("") Then
                  errorMessage = "Multiple Mother Names"
               Else
                  errorMessage = errorMessage & " Multiple Mother Names"
               End If
            End If
         Else
            If father.Equals("") Then
               father = partyName
            Else
               If mother.Equals("") Then
                  mother = partyName
               Else
                  ' When both father and mother are already set, a later non-"D", non-"I" name
                  ' replaces the earlier father.
                  father = partyName
               End If
               If errorMessage.Equals("") Then
                  errorMessage = "Multiple Father Names"
               Else
                  errorMessage = errorMessage & " Multiple Father Names"
               End If
            End If
         End If
         lastDocImageLink = docImageLink
         myStatus.UpdateStatus("Loading " & dataType, False)
      End While
      ' The final group is stored only when it has a child, so a trailing group of only parent
      ' rows is left out.
      If child.Equals("") = False Then
         data = New Dictionary(Of String, String)
         data.Add(birthChildName, child)
         data.Add(birthFatherName, father)
         data.Add(birthMotherName, mother)
         If errorMessage.Equals("") = False Then
            data.Add(errorMessageField, errorMessage)
         End If
         returnData.Add(lastDocImageLink, data)
      End If
      rows.Close()
      cmd.Dispose()
      Return returnData
   End Function

   ''' <summary>
   ''' Builds one entry per row, keyed by image link, holding the id, county, state, city and
   ''' new-name fields. A repeated image link throws out of Add to the caller.
   ''' </summary>
   Public Function loadBirthLegalData(ByVal conSrc As OdbcConnection, logs As List(Of ConversionStorage.Domain.ConversionLog), ByVal nameTable As String, ByVal dataType As String) As Dictionary(Of String, Dictionary(Of String, String))
      Dim returnData As New Dictionary(Of String, Dictionary(Of String, String))
      'Get the data from the access database
      Dim cmd As New OdbcCommand
      cmd.Connection = conSrc
      Dim da As New OdbcDataAdapter
      Dim dtSource As New DataTable
      Dim log As ConversionStorage.Domain.ConversionLog = New ConversionStorage.Domain.ConversionLog
      log.DocNumber = "Unknown"
      log.ConversionSection = GlobalMethods.ConversionSections.Birth.ToString
      cmd.CommandText = "SELECT * FROM " & nameTable
      da.SelectCommand = cmd
      da.Fill(dtSource)

      Dim totRows As Integer = dtSource.Rows.Count
      Dim myStatus As New Status(totRows)

      Dim rows As OdbcDataReader = cmd.ExecuteReader()
      Dim legalId As String = ""
      Dim county As String = ""
      Dim state As String = ""
      Dim city As String = ""
      Dim newName As String = ""
      Dim data As New Dictionary(Of String, String)
      While (rows.Read())
         If frmMain.CheckBoxCencel.Checked = True Then
            myStatus.UpdateMessage("Cancelled", True)
            Exit While
         Else
            myStatus.incrementCount()
         End If

         legalId = GetDataField(rows, birthId)
         county = GetDataField(rows, birthCounty)
         state = GetDataField(rows, birthState)
         city = GetDataField(rows, birthCity)
         newName = GetDataField(rows, birthNewName)
         Dim docImageLink As String = GetDataField(rows, docImageLinkField)

         ' A fresh map per row is needed; reusing one would make every stored entry the same
         ' object with the last row's values.
         data = New Dictionary(Of String, String)
         data.Add(birthId, legalId)
         data.Add(birthCounty, county)
         data.Add(birthState, state)
         data.Add(birthCity, city)
         data.Add(birthNewName, newName)
         returnData.Add(docImageLink, data)
         myStatus.UpdateStatus("Loading " & dataType, False)
      End While

      rows.Close()
      cmd.Dispose()
      Return returnData
   End Function

   ''' <summary>
   ''' Builds a Deceased name for each DocImageLink, plus an Error entry when another party type or
   ''' a second deceased comes with it, before or after.
   ''' </summary>
   Public Function loadDeathNamesData(ByVal conSrc As OdbcConnection, logs As List(Of ConversionStorage.Domain.ConversionLog), ByVal nameTable As String, ByVal dataType As String) As Dictionary(Of String, Dictionary(Of String, String))
      Dim returnData As New Dictionary(Of String, Dictionary(Of String, String))
      'Get the data from the access database
      Dim cmd As New OdbcCommand
      cmd.Connection = conSrc
      Dim da As New OdbcDataAdapter
      Dim dtSource As New DataTable
      Dim log As ConversionStorage.Domain.ConversionLog = New ConversionStorage.Domain.ConversionLog
      log.DocNumber = "Unknown"
      log.ConversionSection = GlobalMethods.ConversionSections.Death.ToString
      cmd.CommandText = "SELECT * FROM " & nameTable
      da.SelectCommand = cmd
      da.Fill(dtSource)

      Dim totRows As Integer = dtSource.Rows.Count
      Dim myStatus As New Status(totRows)

      Dim rows As OdbcDataReader = cmd.ExecuteReader()
      ' This text is shared across rows but rebuilt before each use, so no message carries over
      ' from one link to another.
      Dim errorMessage As String = ""

      While (rows.Read())
         If frmMain.CheckBoxCencel.Checked = True Then
            myStatus.UpdateMessage("Cancelled", True)
            Exit While
         Else
            myStatus.incrementCount()
         End If

         Dim partyType As String = GetDataField(rows, sPartyTypeField)
         Dim partyName As String = GetDataField(rows, sPartyNameField)
         Dim docImageLink As String = GetDataField(rows, docImageLinkField)
         ' Dictionaries are reference types, so once data is the stored entry, the edits below
         ' change that entry in place.
         Dim data As New Dictionary(Of String, String)

         ' Rows of one link share one entry, in whatever order they come.
         If returnData.ContainsKey(docImageLink) Then data = returnData.Item(docImageLink)
         ' Rows need not be adjacent here. For example, link L with rows X "Ann" then D "Bob"
         ' first stores an entry holding only the error text, then adds Deceased Bob to that same
         ' entry.
         If partyType.Equals("D") Then
            Try
               ' A repeated "D" row for a link fails the Add and is caught. The first deceased
               ' name stays and the later one goes to the entry's error text.
               data.Add(deathDeceasedName, partyName)
               ' For a new link this line creates the entry; for a known link it reassigns the
               ' same object.
               returnData.Item(docImageLink) = data
            Catch ex As Exception
               errorMessage = "Error saving Map for name " & partyName
               If data.ContainsKey(errorMessageField) Then errorMessage = data.Item(errorMessageField) & " " & errorMessage
               ' The Add can fail only when data came from returnData, because a fresh map is
               ' empty. Setting the item therefore updates an entry that is already stored.
               data.Item(errorMessageField) = errorMessage
            End Try
         Else
            errorMessage = "Different Party Type: (" & partyType & ") for name " & partyName
            ' Each further non-"D" row of a link adds its text to the entry's error text.
            If data.ContainsKey(errorMessageField) Then errorMessage = data.Item(errorMessageField) & " " & errorMessage
            data.Item(errorMessageField) = errorMessage
            Try
               ' Remove returns False without throwing when the key is absent. For a known link,
               ' data is the stored object, so removing and re-adding leaves the same entry. A
               ' link with only non-"D" rows ends with an error text and no Deceased key.
               returnData.Remove(docImageLink)
               returnData.Add(docImageLink, data)
            Catch ex As Exception
               errorMessage = "Error saving Map"
            End Try
         End If

         myStatus.UpdateStatus("Loading " & dataType, False)
      End While

      rows.Close()
      cmd.Dispose()
      Return returnData
   End Function

   ''' <summary>
   ''' Builds one entry per row, keyed by image link, holding eight death-record fields that include
   ''' birth date and amendment details. A repeated image link throws out of Add to the caller.
   ''' </summary>
   Public Function loadDeathLegalData(ByVal conSrc As OdbcConnection, logs As List(Of ConversionStorage.Domain.ConversionLog), ByVal nameTable As String, ByVal dataType As String) As Dictionary(Of String, Dictionary(Of String, String))
      Dim legalId As String
      Dim legalCounty As String
      Dim legalState As String
      Dim legalCity As String
      Dim returnData As New Dictionary(Of String, Dictionary(Of String, String))
      'Get the data from the access database
      Dim cmd As New OdbcCommand
      cmd.Connection = conSrc
      Dim da As New OdbcDataAdapter
      Dim dtSource As New DataTable
      Dim log As ConversionStorage.Domain.ConversionLog = New ConversionStorage.Domain.ConversionLog
      log.DocNumber = "Unknown"
      log.ConversionSection = GlobalMethods.ConversionSections.Birth.ToString
      cmd.CommandText = "SELECT * FROM " & nameTable
      da.SelectCommand = cmd
      da.Fill(dtSource)

      Dim totRows As Integer = dtSource.Rows.Count
      Dim myStatus As New Status(totRows)

      Dim rows As OdbcDataReader = cmd.ExecuteReader()
      legalId = ""
      legalCounty = ""
      legalState = ""
      Dim legalNewName As String = ""
      legalCity = ""
      Dim legalBirthDate As String = ""
      Dim legalAmendFiled As String = ""
      Dim legalAmendVol As String = ""
      Dim legalAmendPage As String = ""
      While (rows.Read())
         If frmMain.CheckBoxCencel.Checked = True Then
            myStatus.UpdateMessage("Cancelled", True)
            Exit While
         Else
            myStatus.incrementCount()
         End If

         legalId = GetDataField(rows, deathId)
         legalCounty = GetDataField(rows, deathCounty)
         legalBirthDate = GetDataField(rows, deathBirthDate)
         legalState = GetDataField(rows, deathState)
         legalCity = GetDataField(rows, deathCity)
         legalAmendFiled = GetDataField(rows, deathAmendmentFiled)
         legalAmendVol = GetDataField(rows, deathAmendmentVol)
         legalAmendPage = GetDataField(rows, deathAmendmentPage)
         Dim docImageLink As String = GetDataField(rows, docImageLinkField)

         ' Each row gets its own map, so entries never share values.
         Dim data As New Dictionary(Of String, String)
         data.Add(deathId, legalId)
         data.Add(deathCounty, legalCounty)
         data.Add(deathBirthDate, legalBirthDate)
         data.Add(deathState, legalState)
         data.Add(deathCity, legalCity)
         data.Add(deathAmendmentFiled, legalAmendFiled)
         data.Add(deathAmendmentVol, legalAmendVol)
         data.Add(deathAmendmentPage, legalAmendPage)
         returnData.Add(docImageLink, data)
         myStatus.UpdateStatus("Loading " & dataType, False)
      End While

      rows.Close()
      cmd.Dispose()
      Return returnData
   End Function

#End Region

   ''' <summary>
   ''' Returns True when the upper-cased text contains JR, SR, II or IV anywhere, not just as a
   ''' whole word. For example, "Jr." gives True, and so does "VIVIAN" because it contains IV.
   ''' Passing Nothing throws at ToUpper.
   ''' </summary>
   Public Function checkValidSuffix(suffix As String) As Boolean
      Dim suffixCheck As Boolean = suffix.ToUpper.Contains("JR")
      If suffixCheck = False Then
         suffixCheck = suffix.ToUpper.Contains("SR")
      End If
      If suffixCheck = False Then
         suffixCheck = suffix.ToUpper.Contains("II")
      End If
      If suffixCheck = False Then
         suffixCheck = suffix.ToUpper.Contains("III")
      End If
      If suffixCheck = False Then
         suffixCheck = suffix.ToUpper.Contains("IV")
      End If
      Return suffixCheck
   End Function

#Region " Death Dates "
   ''' <summary>
   ''' Normalizes a date string and parses it. Dashes become slashes, and a slashed date gets
   ''' two-digit month and day before STANDARD_DATE_FORMAT is used. Text with no slash is parsed
   ''' with STANDARD_DEATH_DATE_FORMAT instead.
   ''' </summary>
   Public Function formatDeathBirthDate(ByVal strDate As String, logs As List(Of ConversionStorage.Domain.ConversionLog), ByVal logTemplate As ConversionStorage.Domain.ConversionLog) As Date
      Dim returnDate As New Date()
      Try
         If strDate.Contains("-") Then
            strDate = strDate.Replace("-", "/")
         End If
         If strDate.Contains("/") Then
            If strDate.Length < 10 Then
               ' The month pad is tested first so the day pad finds its slash at index 2. For
               ' example, "3/7/1950" becomes "03/7/1950" and then "03/07/1950", while "12/7/1950"
               ' only gets the day pad, giving "12/07/1950".
               If strDate.Substring(1, 1) = "/" Then
                  strDate = "0" & strDate
               End If
            End If
            If strDate.Length < 10 Then
               If strDate.Substring(2, 1) = "/" Then
                  strDate = strDate.Substring(0, 3) & "0" & strDate.Substring(3)
               End If
            End If
            returnDate = GlobalMethods.ParseDateTime(strDate, STANDARD_DATE_FORMAT, deathBirthDate, True, Nothing, logs, logTemplate)
         Else
            returnDate = GlobalMethods.ParseDateTime(strDate, STANDARD_DEATH_DATE_FORMAT, deathBirthDate, True, Nothing, logs, logTemplate)
         End If
      Catch ex As Exception
      End Try
      ' Any exception above is swallowed, and callers then get the default Date of 1/1/0001 rather
      ' than an error.
      Return returnDate
   End Function
#End Region

End Module
