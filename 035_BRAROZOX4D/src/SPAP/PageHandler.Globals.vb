Namespace SPAP

    Partial Friend Class PageHandler

        ''' <summary>The page handler reads the process's invoice package as SPAP (its Config and FingerprintMapping).</summary>
        Private Shared ReadOnly Property SPAP As Context_AccPay
            Get
                Return Globals.SPAP
            End Get
        End Property

    End Class

End Namespace
