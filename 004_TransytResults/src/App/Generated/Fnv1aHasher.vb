' Computes a 32-bit hash of a string, one UTF-16 code unit at a time; a null string returns the
' starting value unchanged.
Namespace App.Generated
NotInheritable Class Fnv1aHasher
    Friend Shared Function ComputeHash(ByVal data As String) As UInt32
        Const p As ULong = 16777619UL
        Dim hash As UInt32 = 2166136261UI

        If Not data Is Nothing Then
            For i As Integer = 0 To data.Length - 1
                ' The product is formed in ULong so it cannot overflow, and the mask keeps only
                ' the low 32 bits so the CUInt conversion always fits.
                hash = CUInt((CULng(AscW(data(i)) Xor hash) * p) And &HFFFFFFFFUL)
            Next
        End If
        Return hash
    End Function

End Class
End Namespace
