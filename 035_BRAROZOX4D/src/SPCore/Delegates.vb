' Declares the handler signatures for events that get or set a dactylogram id.
Namespace SPCore

    Public Delegate Sub GetDactylogramIdEventHandler(ByVal sender As Object, ByVal e As GetTrainingIdArgs)

    Public Delegate Sub SetDactylogramIdEventHandler(ByVal sender As Object, ByVal e As SetDactylogramIdArgs)

End Namespace
