Namespace Cylaza.Sysatro.CAS.Core
''' <summary>
''' The filter handed to a Retrieve method. It holds no condition yet, so Retrieve returns every row.
''' </summary>
Public Class Criteria
End Class
End Namespace
