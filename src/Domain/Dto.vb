Namespace Cylaza.Sysatro.CAS.Domain
''' <summary>
''' A hospital of the CRM.
''' </summary>
Public Class HospitalDto
    Public Property HospitalCode As String = ""
    Public Property CentralHospital As Boolean
End Class

''' <summary>
''' A user of the CRM. A text without a value is "", and UserCode "" means no user.
''' </summary>
Public Class UserProfileDto
    Public Property UserCode As String = ""
    Public Property UserName As String = ""
    Public Property UserDesignation As String = ""
    Public Property UserPassword As String = ""
    Public Property UserRealName As String = ""
    Public Property DoctorCode As String = ""
    Public Property GroupCode As String = ""
    Public Property DefaultHospital As String = ""
    Public Property DefaultModule As String = ""
End Class

''' <summary>
''' A user's rights. The sign-in page only creates it.
''' </summary>
Public Class UserRightsDto
End Class
End Namespace
