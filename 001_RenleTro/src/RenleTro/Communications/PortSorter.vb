Imports System.Text.RegularExpressions

Namespace RenleTro.Communications

    ''' <summary>
    ''' Orders serial port names by their number, so COM2 comes before COM10.
    ''' </summary>
    Public Class PortSorter
        Implements IComparer(Of String)

        ''' <summary>
        ''' Names are compared first by the text left after stripping trailing digits, ordinally,
        ''' then by that number: COM2 and COM10 share the prefix COM, and 2 is below 10.
        ''' </summary>
        Public Function Compare(ByVal x As String, ByVal y As String) As Integer Implements IComparer(Of String).Compare
            Dim Result As Integer = String.CompareOrdinal(Regex.Replace(x, "\d+$", ""), Regex.Replace(y, "\d+$", ""))
            If Result <> 0 Then Return Result
            Return PortNumber(x).CompareTo(PortNumber(y))
        End Function

        ''' <summary>
        ''' A name with no trailing digits gets -1, so COM sorts before COM1.
        ''' </summary>
        Private Shared Function PortNumber(ByVal Name As String) As Long
            Dim Digits As Match = Regex.Match(Name, "\d+$")
            Return If(Digits.Success, Long.Parse(Digits.Value), -1L)
        End Function

    End Class

End Namespace
