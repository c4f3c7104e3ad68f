' Stands in for System.Runtime.InteropServices.Marshal.ReleaseComObject. Under Mono the real one
' throws "Value must be a Com object." for any managed object, such as those of the Excel
' stand-in, so each export would end in an error after it wrote its book. Declared in the
' program's own sources, this class is taken by the compiler instead of mscorlib's (the calls stay
' as written); it holds only ReleaseComObject, so no other Marshal member can be used beside it.
Namespace Global.System.Runtime.InteropServices
    Public Class Marshal
        ' A managed object has no COM reference count to release; 0 is the count left.
        Public Shared Function ReleaseComObject(o As Object) As Integer
            Return 0
        End Function
    End Class
End Namespace
