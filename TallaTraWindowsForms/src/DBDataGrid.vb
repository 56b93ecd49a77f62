''' <summary>
''' Handler signature taking the sender and its argument object by value.
''' </summary>
Public Delegate Sub DataGridColumnCommittedEventHandler(ByVal sender As Object, ByVal e As DataGridColumnCommittedEventArgs)
