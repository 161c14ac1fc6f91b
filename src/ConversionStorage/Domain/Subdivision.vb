Namespace Global.ConversionStorage.Domain

    Public Class Subdivision
        Public Property Name As String
        Public Property Code As String
        Public Property Description As String
        ''' <summary>
        ''' CityID is a plain Integer, so it reads 0 when no city is set.
        ''' </summary>
        Public Property CityID As Integer
    End Class

End Namespace
