Namespace Cylaza.Mediware.CAS.Domain
    ''' <summary>One discount category's account mapping for a hospital, as the page saves it.</summary>
    Public Class FAAccountMapDto
        Public Property AccountCode1 As String
        Public Property HospitalCode As String
        Public Property MainCode As String
    End Class
End Namespace
