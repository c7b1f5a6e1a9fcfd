Imports System.Runtime.CompilerServices
Imports System.Text

Namespace RenleTro.Utility

    ''' <summary>
    ''' Array helpers used as extension methods on the frame and tag data arrays.
    ''' </summary>
    Public Module ArrayEx

        ''' <summary>
        ''' A shallow copy; Nothing gives Nothing.
        ''' </summary>
        <Extension()>
        Public Function Clone(Of T)(ByVal Source() As T) As T()
            If Source Is Nothing Then Return Nothing
            Return CType(Source.Clone(), T())
        End Function

        ''' <summary>
        ''' Copies Length elements starting at Index. Nothing gives a new array of Length elements.
        ''' </summary>
        <Extension()>
        Public Function GetSubset(Of T)(ByVal Source() As T, ByVal Index As Integer, ByVal Length As Integer) As T()
            Dim Result(Length - 1) As T
            If Source IsNot Nothing Then Array.Copy(Source, Index, Result, 0, Length)
            Return Result
        End Function

        ''' <summary>
        ''' The first FirstLength elements of First followed by the first SecondLength of Second.
        ''' </summary>
        <Extension()>
        Public Function Concat(Of T)(ByVal First() As T, ByVal FirstLength As Integer, ByVal Second() As T, ByVal SecondLength As Integer) As T()
            Dim Result(FirstLength + SecondLength - 1) As T
            Array.Copy(First, 0, Result, 0, FirstLength)
            Array.Copy(Second, 0, Result, FirstLength, SecondLength)
            Return Result
        End Function

        ''' <summary>
        ''' Each element formatted with Format (for example "X2"), joined by Separator.
        ''' </summary>
        <Extension()>
        Public Function AsString(Of T As IFormattable)(ByVal Values() As T, ByVal Format As String, ByVal Separator As String) As String
            If Values Is Nothing Then Return ""
            Return String.Join(Separator, Values.Select(Function(v) v.ToString(Format, Globalization.CultureInfo.InvariantCulture)))
        End Function

        ''' <summary>
        ''' Upper-case hex at the element's full width (4 digits a UInt16), with Separator put
        ''' between groups of GroupSize elements. TagData.AsString(1, "") gives "E2801105...".
        ''' </summary>
        <Extension()>
        Public Function AsString(Of T As IFormattable)(ByVal Values() As T, ByVal GroupSize As Integer, ByVal Separator As String) As String
            If Values Is Nothing Then Return ""
            Dim Format As String = "X" & (Runtime.InteropServices.Marshal.SizeOf(GetType(T)) * 2).ToString()
            Dim Text As New StringBuilder
            For i As Integer = 0 To Values.Length - 1
                If i > 0 AndAlso i Mod GroupSize = 0 Then Text.Append(Separator)
                Text.Append(Values(i).ToString(Format, Globalization.CultureInfo.InvariantCulture))
            Next
            Return Text.ToString()
        End Function

    End Module

End Namespace
