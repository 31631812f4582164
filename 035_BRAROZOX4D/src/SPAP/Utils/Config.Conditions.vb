Namespace SPAP.Utils

    Partial Friend Class Config

        ''' <summary>How a value is compared in a master-data full match (CBoost.FullMatch), beside the search modes (EDBSearchMode flags): equal once leading zeros are dropped.</summary>
        Friend Enum eCondition
            None = 0
            delLeadingZeros = 256
        End Enum

    End Class

End Namespace
