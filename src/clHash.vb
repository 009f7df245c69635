Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' SHA digests of text, given back as Base64 text.
''' </summary>
Public Class clHash
    Public Enum GenOp
        ghdoSHA384
        ghdoSHA512
    End Enum

    Public Function Compute(ByVal Value As String, ByVal Op As GenOp) As String
        Using oAlg As HashAlgorithm = If(Op = GenOp.ghdoSHA384, CType(SHA384.Create(), HashAlgorithm), SHA512.Create())
            Return Convert.ToBase64String(oAlg.ComputeHash(Encoding.UTF8.GetBytes(Value)))
        End Using
    End Function
End Class
