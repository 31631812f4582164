Namespace SPAP

    Partial Friend Class VerifyHandler

        ''' <summary>The menu builder reads the verifier of the current job as VerifyCore.</summary>
        Private Shared ReadOnly Property VerifyCore As Zendelor.AddIn.Verify.VerifyCore
            Get
                Return CVerifyCorePointer.VerifyCore
            End Get
        End Property

    End Class

End Namespace
