Imports ConversionStorage.Domain

''' <summary>
''' Builds one Legal (a legal-description line) for a document. No log list is given, so bad
''' values throw and the caller logs the exception.
''' </summary>
Public Class LegalsValidator

#Region "Properties"

    Private iDocID As Integer = 0
    Private sNotes As String = String.Empty
    Private iLegalSort As Integer = 0

#End Region

#Region "Setters"

    ''' <summary>
    ''' DocID must be greater than 0.
    ''' </summary>
    Public Sub setDocID(ByVal DocID As Integer)
        If DocID > 0 Then
            iDocID = DocID
        Else
            Throw New ArgumentOutOfRangeException("DocID", "DocID must be a positive integer")
        End If
    End Sub

    ''' <summary>
    ''' The text is cleaned of control characters first, and the cleaned text may hold up to 4000
    ''' characters; a longer one throws. Nothing or an empty string leaves the notes empty.
    ''' </summary>
    Public Sub setNotes(ByVal Notes As String)
        If Not String.IsNullOrEmpty(Notes) Then
            sNotes = ValidatorUtilities.checkStringForLengthError(Cleaner.cleanText(Notes, Nothing, Nothing), "Notes", 4000, False)
        End If
    End Sub

    ''' <summary>
    ''' The position among the document's legals. Zero and negative values throw.
    ''' </summary>
    Public Sub setLegalSort(ByVal LegalSort As Integer)
        If LegalSort > 0 Then
            iLegalSort = LegalSort
        Else
            Throw New ArgumentOutOfRangeException("LegalSort", "LegalSort needs to be positive: " & LegalSort)
        End If
    End Sub

#End Region

#Region "Validate"

    ''' <summary>
    ''' DocID and notes are required; without either an ArgumentException is thrown. If no sort
    ''' was set the legal goes first (1).
    ''' </summary>
    Public Function Validate() As Legal
        If iDocID = 0 Then
            Throw New ArgumentException("DocID needs to be set to a value")
        End If
        If String.IsNullOrEmpty(sNotes) Then
            Throw New ArgumentException("Notes need to be set to a value")
        End If

        Return New Legal() With {.DocID = iDocID, .Notes = sNotes, .LegalSort = If(iLegalSort > 0, iLegalSort, 1)}
    End Function

#End Region

End Class
