''' <summary>
''' Holds three string values (a time, an availability value and a percentage) behind read/write
''' properties. Each property just stores and returns its private backing field, with no validation
''' or conversion.
''' </summary>
Public Class ClassXML

    Private XMLTime As String
    Public Property Time() As String
        Get
            Return XMLTime
        End Get
        Set(ByVal value As String)
            XMLTime = value
        End Set
    End Property

    Private XMLAvailable As String
    Public Property [Available]() As String
        Get
            Return XMLAvailable
        End Get
        Set(ByVal value As String)
            XMLAvailable = value
        End Set
    End Property

    Private XMLPecentage As String
    Public Property [Pecentage]() As String
        Get
            Return XMLPecentage
        End Get
        Set(ByVal value As String)
            XMLPecentage = value
        End Set
    End Property

End Class
