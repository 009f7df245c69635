''' <summary>
''' Set by clProdSet.CheckActivationValid for the calling program to show.
''' </summary>
Public Module mProdSetInfo
    Public PL_RegisteredCompanyName As String = ""
    Public PL_InstallKey As String = ""
End Module
