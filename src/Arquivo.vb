''' <summary>
''' One database row describing a downloadable file: its path, version, compressed bytes, date and
''' availability.
''' </summary>
Public Class Arquivo
    Public Property Nome As String
    Public Property Versao As Integer
    Public Property Arquivo As Object
    Public Property Diretorio As String
    Public Property Data As Date
    Public Property Disponivel As Boolean
End Class
