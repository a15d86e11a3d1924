' Stand-in for Microsoft.VisualBasic.Compatibility.VB6, the VB6 compatibility library, which is
' not on this machine: only Format, handed on to Microsoft.VisualBasic's Format.
Namespace Microsoft.VisualBasic.Compatibility.VB6
    Public Module Support
        Public Function Format(ByVal Expression As Object, Optional ByVal Style As String = "") As String
            Return Strings.Format(Expression, Style)
        End Function
    End Module
End Namespace
