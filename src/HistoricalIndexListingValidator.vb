Imports ConversionStorage.Domain

''' <summary>
''' Builds one Historical Index folder (a listing) from its name and the ID of the folder it sits
''' in. The caller reuses one instance for every folder segment of a row, setting the name each
''' time and the parent for every segment below the root.
''' </summary>
Public Class HistoricalIndexListingValidator

#Region "Properties"

    Private sName As String = String.Empty
    ''' <summary>
    ''' 0 marks a root folder, and it is what a listing gets when no parent is set.
    ''' </summary>
    Private iParentID As Integer = 0

#End Region

#Region "Setters"

    ''' <summary>
    ''' Folder names take up to 100 characters. No log list is given, so a longer name throws
    ''' ArgumentOutOfRangeException instead of being truncated (a truncated name would no longer
    ''' match the source folder when it is looked up again). Nothing or an empty string clears the
    ''' name, and Validate then returns Nothing.
    ''' </summary>
    Public Sub setName(ByVal Name As String)
        If String.IsNullOrEmpty(Name) Then
            sName = String.Empty
        Else
            sName = ValidatorUtilities.checkStringForLengthError(Name, "HistoricalIndexName", 100, False)
        End If
    End Sub

    ''' <summary>
    ''' 0 (root) is accepted; a negative ID throws.
    ''' </summary>
    Public Sub setParentID(ByVal ParentID As Integer)
        If ParentID >= 0 Then
            iParentID = ParentID
        Else
            Throw New ArgumentOutOfRangeException("ParentID", "ParentID cannot be a negative number")
        End If
    End Sub

#End Region

#Region "Validate"

    ''' <summary>
    ''' Returns Nothing when no name is set, so callers must check for Nothing before storing.
    ''' </summary>
    Public Function Validate() As HistoricalIndexListing
        If String.IsNullOrEmpty(sName) Then
            Return Nothing
        End If

        Return New HistoricalIndexListing() With {.Name = sName, .ParentID = iParentID}
    End Function

#End Region

End Class
