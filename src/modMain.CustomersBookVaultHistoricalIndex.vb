' Converts customer records, Book Vault folder images, historical index images and birth documents
' from source databases into a SQL Server destination. Each Convert routine reads its source table
' twice: a data adapter fills a table only to get the row count for the Status progress display,
' then a reader passes each row to a Process routine. The Book Vault and historical index routines
' split a row's image path into folder names, find or create a listing record for each level, then
' copy or move the image under the destination resource path and store an image record tied to the
' deepest folder. ConvertBirth first loads address, party and legal lookups keyed by image link,
' then hands each document row and its matches to ProcessBirth. Every loop stops at the next row
' once the cancel check box on frmMain is checked.
Imports System.Data.SqlClient
Imports System.Data.Odbc
Imports System.IO
Imports System.Data.OleDb

Imports ConversionStorage
Imports ConversionStorage.Domain

Partial Module modMain

#Region " Main Conversion Sections "

#Region " Customers "
    ''' <summary>
    ''' Builds one Customer from the current reader row. Each field is read, passed through
    ''' Cleaner.cleanText, then handed to the validator, and Validate assembles the result. Any
    ''' exception anywhere in the sequence is logged and the customer is skipped. Pending cleaning
    ''' logs are stored only after a successful insert; when an exception occurs they stay in the
    ''' list.
    ''' </summary>
    Public Sub ProcessCustomers(ByVal dr As OdbcDataReader, ByVal con As SqlConnection, _
                                ByVal status As Status, ByVal logs As List(Of ConversionStorage.Domain.ConversionLog))
        Dim validator As CustomersValidator = New CustomersValidator
        Dim fullName, statusText, returnAddress1, returnAddress2, returnCity, returnState, returnZip, returnPhone, _
        returnFax, returnEmail, returnContact, creditCustomer, debitCustomer, externalID As String

        Dim customer As Customer

        Dim customerName As String = String.Empty

        Try
            ' The name comes from the column named by bookVaultListingNameFromField, the same
            ' setting ProcessBookVault uses for listing names. The raw value is kept in
            ' customerName so the exception message can still name the record if cleaning or
            ' validation fails.
            fullName = GlobalMethods.GetDataField(dr, bookVaultListingNameFromField)
            customerName = fullName
            ' Every cleanText call gets the shared logs list and a fresh ConversionLog tagged with
            ' the Customers section.
            fullName = Cleaner.cleanText(fullName, logs, New ConversionLog With {.ConversionSection = GlobalMethods.ConversionSections.Customers.ToString})
            validator.setName(fullName)

            returnAddress1 = GlobalMethods.GetDataField(dr, returnAdd1Field)
            returnAddress1 = Cleaner.cleanText(returnAddress1, logs, New ConversionLog With {.ConversionSection = GlobalMethods.ConversionSections.Customers.ToString})
            validator.setAddress1(returnAddress1)

            returnAddress2 = GlobalMethods.GetDataField(dr, returnAdd2Field)
            returnAddress2 = Cleaner.cleanText(returnAddress2, logs, New ConversionLog With {.ConversionSection = GlobalMethods.ConversionSections.Customers.ToString})
            validator.setAddress2(returnAddress2)

            returnCity = GlobalMethods.GetDataField(dr, returnCityField)
            returnCity = Cleaner.cleanText(returnCity, logs, New ConversionLog With {.ConversionSection = GlobalMethods.ConversionSections.Customers.ToString})
            validator.setCity(returnCity)

            returnState = GlobalMethods.GetDataField(dr, returnStateField)
            returnState = Cleaner.cleanText(returnState, logs, New ConversionLog With {.ConversionSection = GlobalMethods.ConversionSections.Customers.ToString})
            validator.setState(returnState)

            returnZip = GlobalMethods.GetDataField(dr, returnZipField)
            returnZip = Cleaner.cleanText(returnZip, logs, New ConversionLog With {.ConversionSection = GlobalMethods.ConversionSections.Customers.ToString})
            validator.setZip(returnZip)

            returnPhone = GlobalMethods.GetDataField(dr, "Phone")
            returnPhone = Cleaner.cleanText(returnPhone, logs, New ConversionLog With {.ConversionSection = GlobalMethods.ConversionSections.Customers.ToString})
            validator.setPhone(returnPhone)

            returnFax = GlobalMethods.GetDataField(dr, "Fax")
            returnFax = Cleaner.cleanText(returnFax, logs, New ConversionLog With {.ConversionSection = GlobalMethods.ConversionSections.Customers.ToString})
            validator.setFax(returnFax)

            returnEmail = GlobalMethods.GetDataField(dr, "EMail")
            returnEmail = Cleaner.cleanText(returnEmail, logs, New ConversionLog With {.ConversionSection = GlobalMethods.ConversionSections.Customers.ToString})
            validator.setEMail(returnEmail)

            returnContact = GlobalMethods.GetDataField(dr, "Contact")
            returnContact = Cleaner.cleanText(returnContact, logs, New ConversionLog With {.ConversionSection = GlobalMethods.ConversionSections.Customers.ToString})
            validator.setContact(returnContact)

            creditCustomer = GlobalMethods.GetDataField(dr, "CreditCustomer")
            creditCustomer = Cleaner.cleanText(creditCustomer, logs, New ConversionLog With {.ConversionSection = GlobalMethods.ConversionSections.Customers.ToString})
            ' CBool accepts Boolean words or numbers, so "True" or "1" gives True and "0" gives
            ' False. Any other cleaned text makes CBool throw, and the whole customer goes to the
            ' Catch.
            validator.setCredit(CBool(creditCustomer))

            debitCustomer = GlobalMethods.GetDataField(dr, "DebitCustomer")
            debitCustomer = Cleaner.cleanText(debitCustomer, logs, New ConversionLog With {.ConversionSection = GlobalMethods.ConversionSections.Customers.ToString})
            validator.setDebit(CBool(debitCustomer))

            externalID = GlobalMethods.GetDataField(dr, "CustomerCode")
            externalID = Cleaner.cleanText(externalID, logs, New ConversionLog With {.ConversionSection = GlobalMethods.ConversionSections.Customers.ToString})
            validator.setExternalID(externalID)

            customer = validator.Validate

            statusText = "Converting customer " & customer.CustName
            ' Padding to 75 characters gives every status message the same width.
            status.UpdateStatus(statusText.PadRight(75, " "c), False)

            InsertCustomer(con, customer)

            ' The logs are stored and the list cleared after each customer, so the same entries
            ' are not stored again with the next record.
            If (logs.Any) Then
                ConversionStorage.DataController.ConversionLogProvider.StoreConversionLogs(logs)
                logs.Clear()
            End If


        Catch ex As Exception
            GlobalMethods.WriteConversionLog(0, String.Empty, String.Empty, String.Empty, ex.Message, (If(ex.InnerException IsNot Nothing, ex.InnerException.ToString, "")), _
                 "Exception occurred processing customer record for " & customerName, _
                 GlobalMethods.ConversionSections.Customers.ToString, GlobalMethods.EventType.Exception.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Stores the customer through DataController, then reads the new record's ID from the
    ''' Customers table on con. It returns 0 when either step throws. ProcessCustomers does not use
    ''' the returned ID.
    ''' </summary>
    Public Function InsertCustomer(ByVal con As SqlConnection, ByVal c As Customer) As Integer
        Dim newCustomerID As Integer = 0

        Try
            DataController.Customers.StoreCustomer(c)
            newCustomerID = GlobalMethods.GetNewRecordID(con, "Customers")
        Catch ex As Exception
            GlobalMethods.WriteConversionLog(0, String.Empty, String.Empty, String.Empty, ex.Message, (If(ex.InnerException IsNot Nothing, ex.InnerException.ToString, "")), _
             "Exception occurred writing customer record", GlobalMethods.ConversionSections.Customers.ToString, _
             GlobalMethods.EventType.Exception.ToString)
            newCustomerID = 0
        End Try

        Return newCustomerID
    End Function
#End Region

#Region "Book Vault"

    ''' <summary>
    ''' Converts Book Vault rows one at a time through ProcessBookVault. counter becomes the
    ''' destination image file name and restarts whenever rowNumber reaches a multiple of 1000. Rows
    ''' 1 to 999 get 1 to 999, row 1000 gets 1 and row 1999 gets 1000, so names repeat across
    ''' cycles.
    ''' </summary>
    Public Sub ConvertBookVault(ByVal conSrc As OdbcConnection, ByVal conDest As SqlConnection)


        Dim cmdSelect As OdbcCommand = New OdbcCommand
        Dim cmdDest As SqlCommand = New SqlCommand
        Dim dr As OdbcDataReader

        Dim da As OdbcDataAdapter = New OdbcDataAdapter
        Dim dt As DataTable = New DataTable

        Dim logs As New List(Of ConversionStorage.Domain.ConversionLog)

        Dim counter As Integer

        counter = 0


        cmdSelect.Connection = conSrc
        cmdDest.Connection = conDest
        cmdSelect.CommandText = "SELECT * FROM []"

        da.SelectCommand = cmdSelect
        da.Fill(dt)
        ' dt is filled only so Status knows the total row count. The rows themselves are read
        ' again through the reader below.
        Dim status As New Status(dt.Rows.Count)

        Dim rowNumber As Integer = 0

        dr = cmdSelect.ExecuteReader()
        While dr.Read()
            rowNumber += 1

            If (rowNumber Mod 1000) = 0 Then
                counter = 0
            End If

            counter += 1

            ' The cancelled row is neither counted nor processed. Rows already converted stay in
            ' the destination.
            If frmMain.CheckBoxCencel.Checked = True Then
                status.UpdateMessage("Cancelled", True)
                Exit While
            Else
                status.incrementCount()
            End If

            ' The same cmdDest and logs list are reused for every row.
            ProcessBookVault(dr, conDest, cmdDest, status, counter, logs)
        End While

        dr.Close()

        cmdSelect.Dispose()
        cmdDest.Dispose()

    End Sub

    ''' <summary>
    ''' Converts one Book Vault row. It builds a folder chain from the image path plus the padded
    ''' listing name, finds or creates a BookVault listing for each level, and copies or moves the
    ''' image to a name derived from fileCounter. When the source file exists, it records the image
    ''' under the deepest listing.
    ''' </summary>
    Public Sub ProcessBookVault(ByVal dr As OdbcDataReader, ByVal conDest As SqlConnection, ByVal cmdDest As SqlCommand, ByVal status As Status, ByVal fileCounter As Integer, ByVal logs As List(Of ConversionStorage.Domain.ConversionLog))
        Dim validator As New BookVaultValidator
        Dim sourcePath, listingName, vaultText, relativePath, imageName, sourceFullName, destinationPath As String
        Dim imagePageNumber As Integer

        Dim destinationFileName As String

        Dim bvListing As BookVaultListing
        Dim bvImage As BookVaultImage
        Dim imageValidator As BookVaultImageValidator
        Dim existingFolderID, parentFolderID, segmentNumber As Integer

        vaultText = String.Empty
        ' A fileCounter of 7 gives "0007.tif". Values of 10000 or more keep all their digits.
        destinationFileName = fileCounter.ToString.PadLeft(4, "0"c) + ".tif"

        listingName = String.Empty
        ' With no listing-name column configured, listingName stays empty and vaultText becomes
        ' "0000".
        If Not String.IsNullOrEmpty(bookVaultListingNameFromField) Then
            If Not IsDBNull(dr.Item(bookVaultListingNameFromField)) Then
                listingName = Trim(dr.Item(bookVaultListingNameFromField))
            End If
        End If

        ' Pads short names to four characters, so "7" becomes "0007". Longer names are unchanged.
        vaultText = listingName.PadLeft(4, "0"c)

        sourcePath = String.Empty
        If Not IsDBNull(dr.Item(bookVaultImagePathField)) Then
            sourcePath = Trim(dr.Item(bookVaultImagePathField))
        End If

        ' relativePath is built before the trailing backslash is added. For an image path of "A\B"
        ' and a listing of "0007" it becomes "Book Vault\A\B\0007".
        relativePath = "Book Vault\" & sourcePath & "\" & vaultText
        ' Because this line always leaves a trailing backslash, the check below always passes. An
        ' empty image path becomes "\" and yields a single empty first segment.
        If Not sourcePath.EndsWith("\") Then sourcePath &= "\"

        Dim folderNames As List(Of String) = New List(Of String)
        If (Not String.IsNullOrEmpty(sourcePath)) Then
            Dim remainingPath, segment As String
            remainingPath = sourcePath
            While (remainingPath.Contains("\"))
                ' Each segment is the text up to and including the next backslash, with the
                ' backslash then removed. "A\B\" gives "A", then "B", then an empty remainder.
                segment = remainingPath.Substring(0, remainingPath.IndexOf("\") + 1)
                remainingPath = remainingPath.Substring(segment.Length, remainingPath.Length - segment.Length)
                If (segment.EndsWith("\")) Then segment = segment.Substring(0, segment.Length - 1)
                folderNames.Add(segment)
            End While
            If (Not String.IsNullOrEmpty(remainingPath)) Then folderNames.Add(remainingPath)
            ' The listing name adds the last level, so "A\B\" produces the chain A > B > 0007.
            folderNames.Add(vaultText)
        End If

        existingFolderID = 0
        parentFolderID = 0
        segmentNumber = 0
        status.UpdateStatus("Converting Book Vault records from " & sourcePath, False)

        ' Walks the path segments from the top. The first segment is looked up as a root folder,
        ' and each later one under the ID found or created for the segment before it. After the
        ' loop existingFolderID is the deepest folder, which the image record is attached to.
        For Each s As String In folderNames
            segmentNumber += 1
            ' Only the first segment is looked up as a root folder. The validator instance is
            ' reused for every segment, so each later segment sets its parent explicitly.
            If segmentNumber = 1 Then
                'Look for the first element on the 
                existingFolderID = GlobalMethods.GetBookVaultFolderID(conDest, s)
                If existingFolderID = 0 Then
                    validator.setName(s)
                    bvListing = validator.Validate()
                    If Not IsNothing(bvListing) Then
                        DataController.BookVaultListing.StoreBookVaultListing(bvListing)
                        ' After storing, the new listing's ID is read back from the BookVault
                        ' table and becomes the parent for the next segment.
                        existingFolderID = GlobalMethods.GetNewRecordID(conDest, "BookVault")
                    End If
                End If
            Else
                ' Each later segment is searched only beneath the folder resolved for the segment
                ' before it. Equal names under different parents therefore stay separate listings.
                parentFolderID = existingFolderID

                existingFolderID = GlobalMethods.GetBookVaultFolderID(conDest, s, parentFolderID)
                If existingFolderID = 0 Then
                    validator.setName(s)
                    validator.setParentID(parentFolderID)
                    bvListing = validator.Validate
                    If Not IsNothing(bvListing) Then
                        DataController.BookVaultListing.StoreBookVaultListing(bvListing)
                        existingFolderID = GlobalMethods.GetNewRecordID(conDest, "BookVault")
                    Else
                        ' A segment that names no folder (an empty one) adds no level.
                        existingFolderID = parentFolderID
                    End If
                End If
            End If
        Next

        ' The source image root from the form gets a trailing backslash, so root, relative path
        ' and file name join as "C:\src\" & "A\B\" & "x.tif".
        sourceFullName = frmMain.txtSrcImages.Text
        If Not sourceFullName.EndsWith("\") Then sourceFullName += "\"

        imageValidator = New BookVaultImageValidator
        ' When neither copy option is checked the image is moved. ConvertBirth instead falls back
        ' to copy with overwrite.
        Dim thisBatchCopyType As GlobalMethods.CopyOrMoveImage
        If frmMain.radCopy.Checked Then
            thisBatchCopyType = GlobalMethods.CopyOrMoveImage.CopyOverwrite
        ElseIf frmMain.radCopySkip.Checked Then
            thisBatchCopyType = GlobalMethods.CopyOrMoveImage.CopySkip
        Else
            thisBatchCopyType = GlobalMethods.CopyOrMoveImage.Move
        End If

        cmdDest.CommandText = "SELECT OptionValue FROM Options WHERE OptionKey = 'resource_path'"

        ' The resource path is queried again for every row. If the query returns no row,
        ' ExecuteScalar gives Nothing, which concatenates as empty and leaves "\Images\".
        destinationPath = cmdDest.ExecuteScalar & "\Images\"
        imageName = String.Empty
        If Not IsDBNull(dr.Item(bookVaultFileNameField)) Then
            imageName = Trim(dr.Item(bookVaultFileNameField))
        End If

        imagePageNumber = 1
        If Not String.IsNullOrEmpty(bookVaultPageNumberField) Then
            If Not IsDBNull(dr.Item(bookVaultPageNumberField)) Then
                ' Val reads only the leading number, so "3a" gives 3 and "abc" gives 0. CInt
                ' rounds the result half to even, so 2.5 becomes 2. A missing column setting or a
                ' null value leaves page 1.
                imagePageNumber = CInt(Val(dr.Item(bookVaultPageNumberField) & ""))
            End If
        End If

        destinationPath = destinationPath & relativePath
        ' The destination folder is created even when the source image turns out to be missing.
        If Not Directory.Exists(destinationPath) Then Directory.CreateDirectory(destinationPath)

        ' A missing source file skips only the image record. Any listings created above for this
        ' row remain.
        If System.IO.File.Exists(sourceFullName & sourcePath & imageName) Then
            ' With resource path R, listing 0007 and counter 1 the file lands at R\Images\Book
            ' Vault\A\B\0007\0001.tif.
            GlobalMethods.StoreBookVaultImage(sourceFullName & sourcePath & imageName, destinationPath & "\" & destinationFileName, thisBatchCopyType)
            imageValidator.setBookVaultListingID(existingFolderID)
            imageValidator.setFileName(destinationFileName)
            imageValidator.setRelativePath(relativePath)
            imageValidator.setPageNumber(imagePageNumber)

            ' The stored file name is the counter-based name, not the source file name.
            bvImage = imageValidator.Validate
            DataController.BookVaultImages.StoreBookVaultImage(bvImage)

        End If


    End Sub


#End Region

#Region "Historical Index"
    '  Following is the historical index stuff
    Public Sub ConvertHistoricalIndex(ByVal conSrc As OleDbConnection, ByVal conDest As SqlConnection)
        ' Follows the ConvertBookVault pattern over the OLE DB table tblNewIndex. It uses the same
        ' row count, cancel check and a counter that restarts at each multiple of 1000, and passes
        ' each row to ProcessHistoricalIndex.
        Dim cmdSelect As OleDbCommand = New OleDbCommand
        Dim cmdDest As SqlCommand = New SqlCommand
        Dim dr As OleDbDataReader

        Dim da As OleDbDataAdapter = New OleDbDataAdapter
        Dim dt As DataTable = New DataTable

        Dim logs As New List(Of ConversionStorage.Domain.ConversionLog)

        Dim counter As Integer

        counter = 0


        cmdSelect.Connection = conSrc
        cmdDest.Connection = conDest
        cmdSelect.CommandText = "SELECT * FROM tblNewIndex"


        da.SelectCommand = cmdSelect
        da.Fill(dt)


        Dim status As New Status(dt.Rows.Count)

        dr = cmdSelect.ExecuteReader

        Dim rowNumber As Integer = 0
        While dr.Read()
            rowNumber += 1

            If (rowNumber Mod 1000) = 0 Then
                counter = 0
            End If

            counter += 1

            If frmMain.CheckBoxCencel.Checked = True Then
                status.UpdateMessage("Cancelled", True)
                Exit While
            Else
                status.incrementCount()
            End If

            ProcessHistoricalIndex(dr, conDest, cmdDest, status, counter, logs)

        End While

        dr.Close()

        cmdSelect.Dispose()
        cmdDest.Dispose()
    End Sub
    ''' <summary>
    ''' Converts one historical index row. The ImagePath column's folders become a chain of
    ''' HistoricalIndexListings, with no extra level added after the path. The image is copied or
    ''' moved to a counter-based name and recorded against the deepest listing.
    ''' </summary>
    Public Sub ProcessHistoricalIndex(ByVal dr As OleDbDataReader, ByVal conDest As SqlConnection, ByVal cmdDest As SqlCommand, ByVal status As Status, ByVal fileCounter As Integer, ByVal logs As List(Of ConversionStorage.Domain.ConversionLog))
        Dim validator As New HistoricalIndexListingValidator
        Dim sourcePath, vaultText, relativePath, imageName, sourceFullName, _
            destinationPath, destinationFileName, fileNumberTo, fileNumberFrom As String

        Dim imagePageNumber As Integer

        Dim hiListing As HistoricalIndexListing
        Dim hiImage As HistoricalIndexImage
        Dim imageValidator As HistoricalIndexImageValidator
        Dim existingFolderID, parentFolderID, segmentNumber As Integer

        vaultText = String.Empty
        destinationFileName = fileCounter.ToString.PadLeft(4, "0"c) + ".tif"
        fileNumberFrom = String.Empty

        If Not String.IsNullOrEmpty(sHIListingNameFromField) Then
            If Not IsDBNull(dr.Item(sHIListingNameFromField)) Then
                fileNumberFrom = Trim(dr.Item(sHIListingNameFromField))
            End If
        End If

        fileNumberTo = String.Empty
        If Not String.IsNullOrEmpty(sHIListingNameToField) Then
            If Not IsDBNull(dr.Item(sHIListingNameToField)) Then
                fileNumberTo = Trim(dr.Item(sHIListingNameToField))
            End If
        End If

        If (fileNumberFrom = fileNumberTo) Then
            vaultText = fileNumberFrom

        Else
            If Not String.IsNullOrEmpty(fileNumberFrom) AndAlso Not String.IsNullOrEmpty(fileNumberTo) Then
                vaultText = fileNumberFrom & " - " & fileNumberTo
            End If

        End If


        sourcePath = String.Empty
        ' ImagePath and, below, ImageFileName and PageNumber are fixed column names rather than
        ' configured fields.
        If Not IsDBNull(dr.Item("ImagePath")) Then
            sourcePath = Trim(dr.Item("ImagePath"))
        End If

        ' For "1900\Box3" the relative path becomes "Historical Index\1900\Box3", and the folder
        ' chain is 1900 > Box3.
        relativePath = "Historical Index\" & sourcePath
        If Not sourcePath.EndsWith("\") Then sourcePath &= "\"

        Dim folderNames As List(Of String) = New List(Of String)
        If (Not String.IsNullOrEmpty(sourcePath)) Then
            Dim remainingPath, segment As String
            remainingPath = sourcePath
            While (remainingPath.Contains("\"))
                segment = remainingPath.Substring(0, remainingPath.IndexOf("\") + 1)
                remainingPath = remainingPath.Substring(segment.Length, remainingPath.Length - segment.Length)
                If (segment.EndsWith("\")) Then segment = segment.Substring(0, segment.Length - 1)
                folderNames.Add(segment)
            End While
            If (Not String.IsNullOrEmpty(remainingPath)) Then folderNames.Add(remainingPath)
        End If

        existingFolderID = 0
        parentFolderID = 0
        segmentNumber = 0
        status.UpdateStatus("Converting Historical Index records from " & sourcePath, False)

        ' This is the same walk as the Book Vault loop, using GetHistoricalFolderID and the
        ' HistoricalIndexListings table.
        For Each s As String In folderNames
            segmentNumber += 1
            If segmentNumber = 1 Then
                'Look for the first element on the 
                existingFolderID = GlobalMethods.GetHistoricalFolderID(conDest, s)
                If existingFolderID = 0 Then
                    validator.setName(s)
                    hiListing = validator.Validate()
                    If Not IsNothing(hiListing) Then
                        DataController.HistoricalIndexListings.StoreHistoricalIndexListing(hiListing)
                        existingFolderID = GlobalMethods.GetNewRecordID(conDest, "HistoricalIndexListings")
                    End If
                End If
            Else
                parentFolderID = existingFolderID

                existingFolderID = GlobalMethods.GetHistoricalFolderID(conDest, s, parentFolderID)
                If existingFolderID = 0 Then
                    validator.setName(s)
                    validator.setParentID(parentFolderID)
                    hiListing = validator.Validate
                    If Not IsNothing(hiListing) Then
                        DataController.HistoricalIndexListings.StoreHistoricalIndexListing(hiListing)
                        existingFolderID = GlobalMethods.GetNewRecordID(conDest, "HistoricalIndexListings")
                    Else
                        existingFolderID = parentFolderID
                    End If
                End If
            End If
        Next

        sourceFullName = frmMain.txtSrcImages.Text

        If Not sourceFullName.EndsWith("\") Then sourceFullName += "\"

        imageValidator = New HistoricalIndexImageValidator

        Dim thisBatchCopyType As GlobalMethods.CopyOrMoveImage

        ' The radio button mapping matches ProcessBookVault: with neither copy option checked,
        ' images are moved.
        If frmMain.radCopy.Checked Then
            thisBatchCopyType = GlobalMethods.CopyOrMoveImage.CopyOverwrite
        ElseIf frmMain.radCopySkip.Checked Then
            thisBatchCopyType = GlobalMethods.CopyOrMoveImage.CopySkip
        Else
            thisBatchCopyType = GlobalMethods.CopyOrMoveImage.Move
        End If

        cmdDest.CommandText = "SELECT OptionValue FROM Options WHERE OptionKey = 'resource_path'"

        destinationPath = cmdDest.ExecuteScalar & "\Images\"

        imageName = String.Empty
        If Not IsDBNull(dr.Item("ImageFileName")) Then
            imageName = Trim(dr.Item("ImageFileName"))
        End If

        ' Unlike Book Vault, a missing page number defaults to 0. Val and CInt parse the value as
        ' in ProcessBookVault.
        imagePageNumber = 0
        If Not IsDBNull(dr.Item("PageNumber")) Then
            imagePageNumber = CInt(Val(dr.Item("PageNumber") & ""))
        End If

        destinationPath = destinationPath & relativePath
        If Not Directory.Exists(destinationPath) Then Directory.CreateDirectory(destinationPath)

        ' An image whose path names no folder has no listing to be recorded under, and is skipped.
        If existingFolderID > 0 AndAlso System.IO.File.Exists(sourceFullName & sourcePath & imageName) Then
            GlobalMethods.StoreHistoricalIndexImage(sourceFullName & sourcePath & imageName, destinationPath & "\" & destinationFileName, thisBatchCopyType)
            imageValidator.setIndexListingID(existingFolderID)
            imageValidator.setFileName(destinationFileName)
            imageValidator.setRelativePath(relativePath)
            imageValidator.setPageNumber(imagePageNumber)

            hiImage = imageValidator.Validate
            DataController.HistoricalIndexImages.StoreHistoricalIndexImage(hiImage)
        End If


    End Sub
#End Region

#Region " Birth "

    ''' <summary>
    ''' Converts birth documents. Before reading any document it assigns the module-level
    ''' imageSourcePath, imageCopyMoveType and destinationPath once and loads three lookup tables
    ''' from the source. It then passes each row, with whichever lookup entries match its image
    ''' link, to ProcessBirth.
    ''' </summary>
    Public Sub ConvertBirth(ByVal conSrc As OdbcConnection, ByVal conDest As SqlConnection)
        Dim cmdSelect As OdbcCommand = New OdbcCommand
        Dim cmdDest As SqlCommand = New SqlCommand
        Dim dr As OdbcDataReader
        Dim da As OdbcDataAdapter = New OdbcDataAdapter
        Dim dt As DataTable = New DataTable

        Dim logs As New List(Of ConversionStorage.Domain.ConversionLog)

        Dim addressInfo As Dictionary(Of String, Dictionary(Of String, String))
        Dim namesInfo As Dictionary(Of String, Dictionary(Of String, String))
        Dim legalInfo As Dictionary(Of String, Dictionary(Of String, String))

        cmdSelect.Connection = conSrc
        cmdDest.Connection = conDest


        ' The image option is read once here, so changing the check box during the run has no
        ' effect on this run.
        Dim convertVitalImages As Boolean = frmMain.chkConvVitalImages.Checked

        imageSourcePath = frmMain.txtSrcImages.Text & String.Empty
        ' A backslash is added only when a root is given. An empty root leaves imageSourcePath as
        ' birthSourceImageFolder alone.
        If Not String.IsNullOrEmpty(imageSourcePath) AndAlso Not imageSourcePath.EndsWith("\") Then
            imageSourcePath &= "\"
        End If

        ' A root of "D:\img" and a folder of "Births" give "D:\img\Births".
        imageSourcePath &= birthSourceImageFolder

        ' Radio buttons are tested in a different order from the Book Vault and historical index
        ' routines. With none checked, images are copied with overwrite.
        If frmMain.radMove.Checked Then
            imageCopyMoveType = GlobalMethods.CopyOrMoveImage.Move
        ElseIf frmMain.radCopySkip.Checked Then
            imageCopyMoveType = GlobalMethods.CopyOrMoveImage.CopySkip
        Else
            imageCopyMoveType = GlobalMethods.CopyOrMoveImage.CopyOverwrite
        End If

        Dim sSQL As String
        sSQL = "SELECT OptionValue FROM Options WHERE OptionKey = 'resource_path'"
        cmdDest.CommandText = sSQL

        ' destinationPath here is module-level and is set once for the whole birth run, not per
        ' record.
        destinationPath = cmdDest.ExecuteScalar & "\Images\"

        ' Each lookup maps an image link to a dictionary of string values. This is inferred from
        ' how they are indexed with imageLink below.
        addressInfo = loadAddressData(conSrc, birthMailBackTable, "Birth Addresses")
        namesInfo = loadBirthNamesData(conSrc, logs, birthPartiesTable, "Birth Party Names")
        legalInfo = loadBirthLegalData(conSrc, logs, birthLegalTable, "Birth Legal Data")

        sSQL = "SELECT * FROM [Births Index_DOCS.TXT]"
        cmdSelect.CommandText = sSQL

        da.SelectCommand = cmdSelect
        da.Fill(dt)

        Dim status As New Status(dt.Rows.Count)

        dr = cmdSelect.ExecuteReader()

        While dr.Read()
            If frmMain.CheckBoxCencel.Checked = True Then
                status.UpdateMessage("Cancelled", True)
                Exit While
            Else
                status.incrementCount()
            End If

            ' The status line shows the document number after FixDocumentNumbers is applied.
            status.UpdateStatus("Converting Birth Doc# " & GlobalMethods.FixDocumentNumbers(GlobalMethods.GetDataField(dr, sDocNumberField)), False)

            ' The image link is the key that joins this document row to the preloaded address,
            ' party and legal lookups.
            Dim imageLink As String = GlobalMethods.GetDataField(dr, docImageLinkField)
            Dim addrInfo As Dictionary(Of String, String)
            Dim parties As Dictionary(Of String, String)
            Dim legal As Dictionary(Of String, String)

            ' The Dictionary indexer throws when the key is absent. Catching it turns a missing
            ' entry into Nothing, which is what ProcessBirth receives for documents without
            ' addresses, parties or legal data.
            Try
                addrInfo = addressInfo(imageLink)
            Catch ex As Exception
                addrInfo = Nothing
            End Try

            Try
                parties = namesInfo(imageLink)
            Catch ex As Exception
                parties = Nothing
            End Try

            Try
                legal = legalInfo(imageLink)
            Catch ex As Exception
                legal = Nothing
            End Try

            ' The source connection is passed along with the destination.
            ProcessBirth(dr, conSrc, conDest, convertVitalImages, logs, addrInfo, parties, legal)

        End While

        dr.Close()
        cmdSelect.Dispose()
        cmdDest.Dispose()

    End Sub
#End Region

#End Region

  End Module
