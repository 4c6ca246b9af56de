Public Module StringHelper
    Public Function ParseLikeACommandLine(ByVal data As String) As String()
        If data Is Nothing Then Throw New ArgumentNullException("data")
        Dim chars As Char() = data.ToCharArray()
        Dim sb As New System.Text.StringBuilder()
        Dim betweenQuotes As Boolean = False
        For i As Integer = 0 To chars.Length - 1
            If chars(i) = """" Then
                ' if we encounter a quote, then toggle the flag
                betweenQuotes = Not betweenQuotes
            ElseIf Not betweenQuotes AndAlso chars(i) = " " Then
                sb.Append(vbCr)
            Else
                ' otherwise, append the next char to the stringbuilder
                sb.Append(chars(i))
            End If
        Next
        ' if we are still between quotes, 
        ' then there is a mismatch.
        If betweenQuotes Then _
        Throw New ArgumentException("contains mismatched quote ("")", "data")
        Return sb.ToString().Split(
            {vbCr},
            StringSplitOptions.RemoveEmptyEntries
        )
    End Function

    Public Function EllipsizeByDiff(ByVal value As String,
                                    ByVal diffLength As Integer) As String

        ' preconditions
        If String.IsNullOrEmpty(value) Then Return value
        If diffLength <= 0 Then Return value

        ' MODEL: str(len) -> str(len - diff)

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

        ' in the range [0, ..., Len - ElliLen]
        ' where ElliLen is the length of the ellipsis
        ' plus a minimal margin

        Dim ElliLen As Integer = "...".Length + 2
        Dim availLen As Integer = value.Length - ElliLen

        ' ensure we have enough to work with to do 
        ' the ellipsization
        If availLen <= 0 Then Return value

        ' number of characters that change
        ' should not exceed the available number
        Dim diff As Integer = Math.Min(diffLength, availLen)

        ' in the range [0, ..., Len - diffLen]
        Dim diffAtIdx As Integer = value.Length - diff

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

        Dim remainingLen As Integer = diffAtIdx - "...".Length
        Dim LeftSliceLen As Integer = remainingLen \ 2
        Dim RightSliceLen As Integer = remainingLen - LeftSliceLen

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Return value.Substring(0, LeftSliceLen) _
            & "..." _
            & value.Substring(value.Length - RightSliceLen)

    End Function

    Public Function DifferenceInBytes(ByVal before As String,
                                      ByVal after As String,
                                      Optional ByVal encoding As System.Text.Encoding = Nothing) As Integer
        If encoding Is Nothing Then encoding = System.Text.Encoding.UTF8
        Dim lbefore As Integer = encoding.GetByteCount(before)
        Dim lafter As Integer = encoding.GetByteCount(after)
        DifferenceInBytes = lbefore - lafter
    End Function

    ' on assumption text is an actual number
    Public Function NumDecimalPlaces(ByVal text As String) As Integer

        If String.IsNullOrEmpty(text) Then

            Throw New ArgumentException(
              "text is null or empty",
              "text"
            )

        End If

        Dim d As Decimal
        If Not Decimal.TryParse(text,
                                System.Globalization.NumberStyles.Any,
                                System.Globalization.CultureInfo.CurrentCulture,
                                d) Then

            Throw New ArgumentException(
              "text is not a valid number",
              "text"
            )

        End If


        Dim s As String = d.ToString("0.############################",
                                     Global.System.Globalization.CultureInfo.InvariantCulture)


        ' extract the number of decimals places in string
        Dim ndx As Integer = s.IndexOf("."c)
        If ndx = -1 Then Return 0

        Return s.Length - ndx - 1
    End Function

End Module
