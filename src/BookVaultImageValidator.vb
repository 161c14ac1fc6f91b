Imports ConversionStorage.Domain

''' <summary>
''' Builds one Book Vault image record: the folder it belongs to, its page number, its file name
''' and the folder path relative to the image root. No log list is given, so bad values throw.
''' </summary>
Public Class BookVaultImageValidator

#Region "Properties"

    Private iBookVaultListingID As Integer = 0
    Private iPageNumber As Integer = 0
    Private sFileName As String = String.Empty
    Private sRelativePath As String = String.Empty

#End Region

#Region "Setters"

    ''' <summary>
    ''' The folder ID must be greater than 0.
    ''' </summary>
    Public Sub setBookVaultListingID(ByVal BookVaultListingID As Integer)
        If BookVaultListingID > 0 Then
            iBookVaultListingID = BookVaultListingID
        Else
            Throw New ArgumentOutOfRangeException("BookVaultListingID", "BookVaultListingID must be a positive integer")
        End If
    End Sub

    ''' <summary>
    ''' The file name is required and takes up to 100 characters.
    ''' </summary>
    Public Sub setFileName(ByVal FileName As String)
        If String.IsNullOrEmpty(FileName) Then
            Throw New ArgumentNullException("FileName", "The image file name cannot be empty")
        End If
        sFileName = ValidatorUtilities.checkStringForLengthError(FileName, "FileName", 100, False)
    End Sub

    ''' <summary>
    ''' The path relative to the image root takes up to 255 characters. Nothing is stored as an
    ''' empty string.
    ''' </summary>
    Public Sub setRelativePath(ByVal RelativePath As String)
        If String.IsNullOrEmpty(RelativePath) Then
            sRelativePath = String.Empty
        Else
            sRelativePath = ValidatorUtilities.checkStringForLengthError(RelativePath, "RelativePath", 255, False)
        End If
    End Sub

    ''' <summary>
    ''' 0 (no page number in the source) is accepted; a negative page throws.
    ''' </summary>
    Public Sub setPageNumber(ByVal PageNumber As Integer)
        If PageNumber >= 0 Then
            iPageNumber = PageNumber
        Else
            Throw New ArgumentOutOfRangeException("PageNumber", "PageNumber cannot be a negative number")
        End If
    End Sub

#End Region

#Region "Validate"

    ''' <summary>
    ''' The folder ID and file name are required; without either an ArgumentException is thrown.
    ''' Never returns Nothing.
    ''' </summary>
    Public Function Validate() As BookVaultImage
        If iBookVaultListingID = 0 Then
            Throw New ArgumentException("BookVaultListingID needs to be set to a value")
        End If
        If String.IsNullOrEmpty(sFileName) Then
            Throw New ArgumentException("FileName needs to be set to a value")
        End If

        Return New BookVaultImage() With {.BookVaultListingID = iBookVaultListingID, .PageNumber = iPageNumber, _
                                          .FileName = sFileName, .RelativePath = sRelativePath}
    End Function

#End Region

End Class
