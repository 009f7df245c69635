Option Strict Off
Option Explicit On

Imports System
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace ObberenWeb
    
    ''' <summary>
    ''' Client of the licence web service. Its address is the calling program's appSettings
    ''' entry "ObberenWeb.PalladWebWPF"; no address is written here.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     WebServiceBindingAttribute(Name:="PalladWebWPFSoap", [Namespace]:="http://tempuri.org/")>  _
    Public Class PalladWebWPF
        Inherits SoapHttpClientProtocol
        
        ''' <summary>
        ''' Invoke throws if Url is Nothing, so a missing appSettings key fails on the first call
        ''' rather than here; no fallback address is set anywhere in this class.
        ''' </summary>
        Public Sub New()
            MyBase.New
            Me.Url = System.Configuration.ConfigurationManager.AppSettings("ObberenWeb.PalladWebWPF")
        End Sub
        
        '''<remarks/>
        <SoapDocumentMethodAttribute("http://tempuri.org/ActivateOnly")>  _
        Public Function ActivateOnly(ByVal InstallKey As String, ByVal HDDSerial As String, ByVal ProductID As String, ByVal Val1 As String, ByVal Val2 As String, ByVal MachineName As String, ByVal OSVersion As String, ByVal AppVersion As String, ByVal ActPassword As String, ByVal ProdVersion As Integer) As clRegister
            ' Invoke matches this array to the parameters of the method named by the first
            ' argument, by position, so the order must stay identical to the signature; reordering
            ' either one alone sends values under the wrong element names.
            Dim results() As Object = Me.Invoke("ActivateOnly", New Object() {InstallKey, HDDSerial, ProductID, Val1, Val2, MachineName, OSVersion, AppVersion, ActPassword, ProdVersion})
            ' Invoke returns the response values with the return value at index 0; a SOAP fault
            ' raises SoapException from Invoke instead, so callers must handle both that exception
            ' and a False Success on the returned object.
            Return CType(results(0),clRegister)
        End Function
        
        '''<remarks/>
        <SoapDocumentMethodAttribute("http://tempuri.org/Register")>  _
        Public Function Register(ByVal InstallKey As String, ByVal HDDSerial As String, ByVal ProductID As String, ByVal Val1 As String, ByVal Val2 As String, ByVal CompanyName As String, ByVal Contact As String, ByVal Address As String, ByVal City As String, ByVal Province As String, ByVal Postal As String, ByVal Country As String, ByVal Phone As String, ByVal Fax As String, ByVal Email As String, ByVal MachineName As String, ByVal OSVersion As String, ByVal AppVersion As String, ByVal ProdVersion As Integer, ByVal SEDAClient As Boolean, ByVal MajorDivision As String, ByVal MajorGroup As String) As clRegister
            ' All 22 values go in signature order; ProdVersion and SEDAClient are typed Integer
            ' and Boolean, so they serialize as numeric and boolean XML, not as text like the
            ' rest.
            Dim results() As Object = Me.Invoke("Register", New Object() {InstallKey, HDDSerial, ProductID, Val1, Val2, CompanyName, Contact, Address, City, Province, Postal, Country, Phone, Fax, Email, MachineName, OSVersion, AppVersion, ProdVersion, SEDAClient, MajorDivision, MajorGroup})
            ' CType on Nothing yields Nothing, so if the response carries no result element the
            ' caller gets Nothing and must check it before reading Success.
            Return CType(results(0),clRegister)
        End Function
        
        '''<remarks/>
        <SoapDocumentMethodAttribute("http://tempuri.org/RegisterUsingPrevRelease")>  _
        Public Function RegisterUsingPrevRelease(ByVal PrevInstallKey As String, ByVal InstallKey As String, ByVal HDDSerial As String, ByVal ProductID As String, ByVal Val1 As String, ByVal Val2 As String, ByVal CompanyName As String, ByVal Contact As String, ByVal Address As String, ByVal City As String, ByVal Province As String, ByVal Postal As String, ByVal Country As String, ByVal Phone As String, ByVal Fax As String, ByVal Email As String, ByVal MachineName As String, ByVal OSVersion As String, ByVal AppVersion As String, ByVal ProdVersion As Integer) As clRegister
            ' PrevInstallKey leads the array just as it leads the signature; the remaining values
            ' follow Register's order but without SEDAClient, MajorDivision and MajorGroup.
            Dim results() As Object = Me.Invoke("RegisterUsingPrevRelease", New Object() {PrevInstallKey, InstallKey, HDDSerial, ProductID, Val1, Val2, CompanyName, Contact, Address, City, Province, Postal, Country, Phone, Fax, Email, MachineName, OSVersion, AppVersion, ProdVersion})
            Return CType(results(0),clRegister)
        End Function
        
        '''<remarks/>
        <SoapDocumentMethodAttribute("http://tempuri.org/ReActivation")>  _
        Public Function ReActivation(ByVal InstallKey As String, ByVal HDDSerial As String, ByVal ProductID As String, ByVal Val1 As String, ByVal Val2 As String, ByVal MachineName As String, ByVal OSVersion As String, ByVal AppVersion As String) As clRegister
            ' ReActivation and DeActivation send the same eight values in the same order and
            ' differ only in the operation name.
            Dim results() As Object = Me.Invoke("ReActivation", New Object() {InstallKey, HDDSerial, ProductID, Val1, Val2, MachineName, OSVersion, AppVersion})
            Return CType(results(0),clRegister)
        End Function
        
        '''<remarks/>
        <SoapDocumentMethodAttribute("http://tempuri.org/DeActivation")>  _
        Public Function DeActivation(ByVal InstallKey As String, ByVal HDDSerial As String, ByVal ProductID As String, ByVal Val1 As String, ByVal Val2 As String, ByVal MachineName As String, ByVal OSVersion As String, ByVal AppVersion As String) As clRegister
            Dim results() As Object = Me.Invoke("DeActivation", New Object() {InstallKey, HDDSerial, ProductID, Val1, Val2, MachineName, OSVersion, AppVersion})
            Return CType(results(0),clRegister)
        End Function
        
        '''<remarks/>
        <SoapDocumentMethodAttribute("http://tempuri.org/ChangeActPassword")>  _
        Public Function ChangeActPassword(ByVal InstallKey As String, ByVal Val1 As String, ByVal Val2 As String, ByVal OldPassword As String, ByVal NewPassword As String) As clRegister
            ' Unlike the other clRegister calls, no machine or hardware values are sent, only the
            ' key, Val1, Val2 and the two passwords.
            Dim results() As Object = Me.Invoke("ChangeActPassword", New Object() {InstallKey, Val1, Val2, OldPassword, NewPassword})
            Return CType(results(0),clRegister)
        End Function
        
        '''<remarks/>
        <SoapDocumentMethodAttribute("http://tempuri.org/ReturnProductActiveFlag")>  _
        Public Function ReturnProductActiveFlag(ByVal InstallKey As String) As Boolean
            Dim results() As Object = Me.Invoke("ReturnProductActiveFlag", New Object() {InstallKey})
            ' CType of Nothing to Boolean gives False in Visual Basic, so an empty result reads
            ' the same as an inactive product.
            Return CType(results(0),Boolean)
        End Function
        
        '''<remarks/>
        <SoapDocumentMethodAttribute("http://tempuri.org/GetUsersCount")>  _
        Public Function GetUsersCount(ByVal InstallKey As String) As System.Data.DataTable
            ' The table's columns come from the schema in the response, so readers must look up
            ' columns by the names the service sends.
            Dim results() As Object = Me.Invoke("GetUsersCount", New Object() {InstallKey})
            Return CType(results(0),System.Data.DataTable)
        End Function
        
        '''<remarks/>
        <SoapDocumentMethodAttribute("http://tempuri.org/GetExpirationDate")>  _
        Public Function GetExpirationDate(ByVal InstallKey As String) As System.Data.DataTable
            Dim results() As Object = Me.Invoke("GetExpirationDate", New Object() {InstallKey})
            Return CType(results(0),System.Data.DataTable)
        End Function
        
        '''<remarks/>
        <SoapDocumentMethodAttribute("http://tempuri.org/FindAccountants")>  _
        Public Function FindAccountants() As System.Data.DataSet
            ' Object(-1) {} declares an upper bound of -1, which is a zero-length array, matching
            ' a call with no parameters.
            Dim results() As Object = Me.Invoke("FindAccountants", New Object(-1) {})
            Return CType(results(0),System.Data.DataSet)
        End Function
    End Class
    
    '''<remarks/>
    <XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class clRegister
        ''' <summary>
        ''' The four properties are read and written by the XML serializer as child elements of the
        ''' result, so each needs a public getter and setter; renaming one breaks the match with the
        ''' response elements.
        ''' </summary>
        Public Property Success As Boolean
        ''' <summary>
        ''' Only the values the service fills in are shown here; Success is the flag callers should
        ''' test before reading CompanyName or Password.
        ''' </summary>
        Public Property ErrorMessage As String
        Public Property CompanyName As String
        Public Property Password As String
    End Class
    
    '''<remarks/>
    <XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class clUpdate
    End Class
    
End Namespace
