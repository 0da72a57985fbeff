''' <summary>
''' Holds one login's name, email and password, all empty by default.
''' </summary>
Public Class Account
    Public Property Name As String = ""
    Public Property Email As String = ""
    Public Property Password As String = ""
End Class
