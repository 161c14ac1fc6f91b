Imports ConversionStorage.Domain

''' <summary>
''' Builds one page Image of a document. The caller reuses one instance for every page of a
''' document, setting the page number and file name for each. Validate returns Nothing when the
''' image cannot be registered (no document found or no file name), and the caller then skips
''' the page.
''' </summary>
Public Class ImagesValidator

#Region "Properties"

    Private iDocID As Integer = 0
    Private iPageNumber As Integer = 0
    Private sFileName As String = String.Empty
    Private sRelativePath As String = String.Empty

#End Region

#Region "Setters"

    ''' <summary>
    ''' 0 is accepted: it is what the caller has when the image link matches no document, and
    ''' Validate then returns Nothing. A negative ID throws.
    ''' </summary>
    Public Sub setDocID(ByVal DocID As Integer)
        If DocID >= 0 Then
            iDocID = DocID
        Else
            Throw New ArgumentOutOfRangeException("DocID", "DocID cannot be a negative number")
        End If
    End Sub

    ''' <summary>
    ''' Pages are numbered from 1. Zero and negative values throw.
    ''' </summary>
    Public Sub setPageNumber(ByVal PageNumber As Integer)
        If PageNumber > 0 Then
            iPageNumber = PageNumber
        Else
            Throw New ArgumentOutOfRangeException("PageNumber", "PageNumber must be a positive integer")
        End If
    End Sub

    ''' <summary>
    ''' The target file name takes up to 100 characters; a longer one throws. Nothing or an empty
    ''' string clears it.
    ''' </summary>
    Public Sub setFileName(ByVal FileName As String)
        If String.IsNullOrEmpty(FileName) Then
            sFileName = String.Empty
        Else
            sFileName = ValidatorUtilities.checkStringForLengthError(FileName, "FileName", 100, False)
        End If
    End Sub

    ''' <summary>
    ''' The folder relative to the image root (department\yyyy\MMM\dd) takes up to 255
    ''' characters; a longer one throws. Nothing is stored as an empty string.
    ''' </summary>
    Public Sub setRelativePath(ByVal RelativePath As String)
        If String.IsNullOrEmpty(RelativePath) Then
            sRelativePath = String.Empty
        Else
            sRelativePath = ValidatorUtilities.checkStringForLengthError(RelativePath, "RelativePath", 255, False)
        End If
    End Sub

#End Region

#Region "Validate"

    ''' <summary>
    ''' Returns Nothing when the document ID is 0 or no file name or page number is set. Callers
    ''' must check for Nothing.
    ''' </summary>
    Public Function Validate() As ConversionStorage.Domain.Image
        If iDocID = 0 OrElse iPageNumber = 0 OrElse String.IsNullOrEmpty(sFileName) Then
            Return Nothing
        End If

        Return New ConversionStorage.Domain.Image() With {.DocID = iDocID, .PageNumber = iPageNumber, .FileName = sFileName, .RelativePath = sRelativePath}
    End Function

#End Region

End Class
