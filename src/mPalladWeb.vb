Imports System.Configuration

''' <summary>
''' The two access values that go with every call to the licence web service. They belong to
''' the calling program and are read from its configuration (appSettings), "" where unset.
''' </summary>
Public Module mPalladWeb
    Public Function PalladVal() As String
        Return If(ConfigurationManager.AppSettings("PalladVal"), "")
    End Function

    Public Function PalladVal2() As String
        Return If(ConfigurationManager.AppSettings("PalladVal2"), "")
    End Function
End Module
