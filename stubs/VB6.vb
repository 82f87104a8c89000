' Stand-in for the VB6 compatibility library (Microsoft.VisualBasic.Compatibility), which cannot be
' had here. It holds only what Project1 calls: FixedLengthString's constructor and VB6.Format.
Namespace Microsoft.VisualBasic.Compatibility.VB6

    Public Class FixedLengthString
        Private m_Value As String

        Public Sub New(ByVal MaxChars As Integer)
            m_Value = New String(" "c, MaxChars)
        End Sub
    End Class

    Public Module Support
        ' A string holding a number, as Str() writes it, is formatted as that number.
        Public Function Format(ByVal Expression As Object, Optional ByVal Style As String = "") As String
            Dim number As Double
            If TypeOf Expression Is String AndAlso Double.TryParse(CStr(Expression), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, number) Then
                Expression = number
            End If
            Return Strings.Format(Expression, Style)
        End Function
    End Module

End Namespace
