''' <summary>
''' Handler signature for events raised with PostCodeChangedEventArgs and their sender.
''' </summary>
Public Delegate Sub PostCodeChangedEventHandler(ByVal sender As Object, ByVal e As PostCodeChangedEventArgs)
