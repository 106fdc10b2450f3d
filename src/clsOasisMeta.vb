''' <summary>
''' Holds a response's meta block: version, status code and text, request, time, count and limit.
''' </summary>
Public Class clsOasisMeta
    Public Property version As Integer
    Public Property code As Integer
    Public Property status As String
    Public Property request As String
    Public Property time As String
    Public Property count As Integer
    Public Property limit As Integer
End Class
