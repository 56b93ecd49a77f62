''' <summary>
''' Handler signature for events raised with GridReferenceChangedEventArgs and their sender.
''' </summary>
Public Delegate Sub GridReferenceChangedEventHandler(ByVal sender As Object, ByVal e As GridReferenceChangedEventArgs)
