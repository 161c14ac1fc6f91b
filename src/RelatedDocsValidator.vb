' Collects a document ID, a related document ID and the related document's number, book and page,
' then Validate builds a RelatedDocument from those five values. Each setter throws
' ArgumentOutOfRangeException on a bad value rather than truncating it. The string setters read
' Length directly, so a Nothing string raises NullReferenceException. Validate returns Nothing,
' instead of throwing, when no document ID was set.
Imports ConversionStorage.Domain
Public Class RelatedDocsValidator

#Region "Constructor"

    Public Enum Fields
        RelatedDocID
        DocID
        RelationID
        RelatedDocNumber
        RelatedBook
        RelatedPage
        PartialRelease
        FullRelease
        Released
        SortOrder
        RelatedVolCert
    End Enum

#End Region

#Region "Properties"

    Private iRelatedDocID As Integer = 0
    Private iDocID As Integer = 0
    Private iRelationID As Integer = 0
    Private sRelatedDocNumber As String = String.Empty
    Private sRelatedBook As String = String.Empty
    Private sRelatedPage As String = String.Empty
    Private bPartialRelease As Boolean = False
    Private bFullRelease As Boolean = False
    Private bReleased As Boolean = False
    Private iSortOrder As Integer = 0
    Private sRelatedVolCert As String = String.Empty

#End Region

#Region "Setters"

    Public Sub setDocID(ByVal docID As Integer)
        ' Only positive IDs are stored, so iDocID is either 0 (never set) or positive.
        If docID > 0 Then
            iDocID = docID
        Else
            Throw New ArgumentOutOfRangeException("DocID", "DocID must be a positive integer")
        End If

    End Sub

    Public Sub setRelatedDocID(ByVal relDoc As Integer)
        ' Zero is allowed here, matching the default.
        If relDoc >= 0 Then
            iRelatedDocID = relDoc
        Else
            Throw New ArgumentOutOfRangeException("RelatedDocID", "RelatedDocID cannot be a negative number")
        End If

    End Sub

    Public Sub setRelatedDocNumber(ByVal RelatedDoc As String, ByVal logMessage As Boolean, ByRef logs As List(Of ConversionLog), ByVal logTemplate As ConversionLog)
        ' More than 20 characters always throws; the logging arguments do not turn this into
        ' truncation.
        If RelatedDoc.Length > 20 Then
            Throw New ArgumentOutOfRangeException("RelatedDocNumber", "RelatedDocNumber must be 20 characters or fewer")
        Else
            sRelatedDocNumber = RelatedDoc
        End If
    End Sub

    Public Sub setRelatedBook(ByVal Book As String)
        ' Book allows 30 characters and page 10; both throw when longer.
        If Book.Length > 30 Then
            Throw New ArgumentOutOfRangeException("RelatedBook", "RelatedBook must be 30 characters or fewer")
        Else
            sRelatedBook = Book
        End If
    End Sub

    Public Sub setRelatedPage(ByVal Page As String)
        If Page.Length > 10 Then
            Throw New ArgumentOutOfRangeException("RelatedPage", "RelatedPage must be 10 characters or fewer")
        Else
            sRelatedPage = Page
        End If
    End Sub
#End Region

#Region "Validate"
    Public Function Validate() As RelatedDocument
        ' Since setDocID rejects values below 1, this test fails only when setDocID was never
        ' called.
        If iDocID > 0 Then
            Dim relatedDoc = New RelatedDocument() With {.DocID = iDocID, .RelatedDocID = iRelatedDocID, .RelatedDocNumber = sRelatedDocNumber, .RelatedBook = sRelatedBook, .RelatedPage = sRelatedPage}
            Return relatedDoc
        Else
            Return Nothing
        End If
    End Function
#End Region

End Class
