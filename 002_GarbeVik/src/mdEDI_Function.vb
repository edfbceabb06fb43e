''' <summary>
''' Builds fixed-width text fields, each followed by CRLF, for four field kinds. `an` is padded on
''' the right or cut to FieldLen characters. `v` is fitted to FieldLen * 3 UTF-8 bytes measured by
''' LengField. `n` is a number with trailing decimal zeros stripped by the format_EDI_Number
''' helpers, then right-aligned. `d` is right-aligned as given.
''' </summary>
Module mdEDI_Function
    Enum EDI_Type
        an = 1
        n = 2
        v = 3
        d = 4
    End Enum

    Public Function EDI_Create_Field(ByVal FieldValue As String, _
                                     ByVal FieldLen As Long, ByVal FieldType As EDI_Type) As String
        Dim FieldOut As String = ""
        Dim EDI_Number As String
        If FieldType = EDI_Type.an Then
            If Len(FieldValue) < FieldLen Then
                ' Left-aligns the value, adding trailing spaces up to FieldLen characters.
                FieldOut = String.Format("{0,-" & FieldLen & "}", FieldValue)
            ElseIf Len(FieldValue) = FieldLen Then
                FieldOut = FieldValue
            Else
                FieldOut = FieldValue.Substring(0, FieldLen)
            End If
        ElseIf FieldType = EDI_Type.v Then
            If LengField(FieldValue) < FieldLen * 3 Then
                ' Pads with one space per missing byte: "é" (1 character, 2 bytes) with FieldLen 1
                ' gets width 1 + (3 - 2) = 2, so "é " fills exactly 3 bytes.
                FieldOut = String.Format("{0,-" & (FieldValue.Length + (FieldLen * 3 - LengField(FieldValue))) & "}", FieldValue)
            ElseIf LengField(FieldValue) = FieldLen * 3 Then
                FieldOut = FieldValue
            Else
                ' Keeps the leftmost characters that fit in FieldLen * 3 bytes.
                FieldOut = FieldValue
                While LengField(FieldOut) > FieldLen * 3
                    FieldOut = FieldOut.Substring(0, FieldOut.Length - 1)
                End While
            End If
        ElseIf FieldType = EDI_Type.n Then
            EDI_Number = format_EDI_Number(FieldValue)
            If Len(EDI_Number) <= FieldLen Then
                ' A short number is right-aligned with leading spaces, so "12.5" in a field of 6
                ' becomes "  12.5".
                FieldOut = String.Format("{0," & FieldLen & "}", EDI_Number)
            ElseIf Len(EDI_Number) = FieldLen Then
                FieldOut = EDI_Number
            Else
                ' Only decimals are cut: the digits before the dot stay, so the value keeps its size.
                EDI_Number = format_EDI_Number2(EDI_Number.Substring(0, Math.Max(FieldLen, InStr(EDI_Number & ".", ".") - 1)))
                FieldOut = String.Format("{0," & FieldLen & "}", EDI_Number)
            End If
        ElseIf FieldType = EDI_Type.d Then
            ' Right-aligned and never cut, so a value longer than FieldLen comes out at its full
            ' length.
            FieldOut = String.Format("{0," & FieldLen & "}", FieldValue)
        End If
        FieldOut = FieldOut & vbCrLf
        Return FieldOut
    End Function
    Public Function LengField(ByVal fieldValue As String) As Long
        LengField = System.Text.Encoding.UTF8.GetByteCount(fieldValue)
    End Function

    Public Function format_EDI_Number(ByVal myValue As String) As String
        ' A dot at index 0, or no dot at all, leaves the value unchanged.
        If myValue.IndexOf(".") >= 1 Then
            Return format_EDI_Number2(myValue)
        Else
            Return myValue
        End If
    End Function
    Public Function format_EDI_Number2(ByVal value As String)
        Dim lastChar As String
        Dim value_new As String
        Dim isDone As Boolean = False
        value_new = value
        ' Only values with a dot past the first character are trimmed, so "100" keeps its zeros
        ' while "12.500" becomes "12.5" and "12.000" loses its zeros and then its dot to become
        ' "12".
        If value_new.IndexOf(".") >= 1 Then
            While isDone = False
                lastChar = Microsoft.VisualBasic.Right(value_new, 1)
                If lastChar = "0" Then
                    value_new = Microsoft.VisualBasic.Left(value_new, Microsoft.VisualBasic.Len(value_new) - Microsoft.VisualBasic.Len(lastChar))
                    isDone = False
                Else
                    isDone = True
                End If
            End While
            lastChar = Microsoft.VisualBasic.Right(value_new, 1)
            If lastChar = "." Then
                value_new = Microsoft.VisualBasic.Left(value_new, Microsoft.VisualBasic.Len(value_new) - Microsoft.VisualBasic.Len(lastChar))
            End If
        End If
        Return value_new
    End Function
End Module
