' Stand-in for the obfuscator's encrypted string store ([Module].p/q/s/t/u(Of T)(id)): it decodes
' nothing and gives back the id as text.
Friend Module [Module]
    Friend Function p(Of TResult)(id As UInteger) As TResult
        Return CType(CObj(CStr(id)), TResult)
    End Function
    Friend Function q(Of TResult)(id As UInteger) As TResult
        Return p(Of TResult)(id)
    End Function
    Friend Function s(Of TResult)(id As UInteger) As TResult
        Return p(Of TResult)(id)
    End Function
    Friend Function t(Of TResult)(id As UInteger) As TResult
        Return p(Of TResult)(id)
    End Function
    Friend Function u(Of TResult)(id As UInteger) As TResult
        Return p(Of TResult)(id)
    End Function
End Module
