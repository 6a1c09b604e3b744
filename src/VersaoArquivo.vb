''' <summary>
''' Locally installed version of one file path, stored as a list in Versao.json.
''' </summary>
Public Class VersaoArquivo
    Public Property Nome As String
    Public Property Versao As Integer
End Class
