' Stand-in for a third-party licence check that no package serves. It always refuses.
Namespace InTheHand
    Public Class Registration
        Public Shared Function Check(ByVal license As Byte(), ByVal key As String) As Boolean
            Return False
        End Function
    End Class
End Namespace
