Namespace SPAP.Utils

    Partial Friend Class Config

        ''' <summary>How a value is compared in a master-data full match (CBoost.FullMatch).</summary>
        Friend Enum eCondition
            None = 0
            delLeadingZeros = 1
        End Enum

    End Class

End Namespace
