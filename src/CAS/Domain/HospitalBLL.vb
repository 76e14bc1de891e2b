Imports Cylaza.Mediware.CAS.Core

Namespace Cylaza.Mediware.CAS.Domain

    Public Class HospitalBLL

        ''' <summary>
        ''' The hospitals, in the order of their codes.
        ''' </summary>
        Public Function Retrieve(ByVal criteria As Criteria) As List(Of HospitalDto)
            Dim hospitals As New List(Of HospitalDto)
            ' Reads only HOSPITALDECIMAL, ordered by HO_CODE, so the list keeps the order of the
            ' codes.
            For Each row As DataRow In Fill("Hospital", "SELECT HOSPITALDECIMAL FROM HOSPITAL ORDER BY HO_CODE").Rows
                ' The Object from the row is converted to Integer implicitly; a DBNull value
                ' throws InvalidCastException here.
                hospitals.Add(New HospitalDto With {.HospitalDecimal = row("HOSPITALDECIMAL")})
            Next
            Return hospitals
        End Function

    End Class

End Namespace
