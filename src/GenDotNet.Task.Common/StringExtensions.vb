Public Module StringExtensions
    ''' <summary>
    ''' The part after the last delimiter, or the whole string where there is none.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function SubstringAfterLast(ByVal value As String, ByVal delimiter As String) As String
        Dim index As Integer = value.LastIndexOf(delimiter, StringComparison.Ordinal)
        If index < 0 Then
            Return value
        End If
        Return value.Substring(index + delimiter.Length)
    End Function
End Module
