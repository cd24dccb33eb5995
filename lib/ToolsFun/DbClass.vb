Namespace DbClass

    ''' <summary>
    ''' The named values of one SQL text, such as "@Year" and 115. GetDbTable hands each one to the
    ''' SqlCommand; a Nothing value goes as DBNull.
    ''' </summary>
    Public Class ParameterCollection
        Inherits Dictionary(Of String, Object)
    End Class

End Namespace
