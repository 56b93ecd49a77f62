''' <summary>
''' Handler signature for events raised with DurationChangedEventArgs and their sender.
''' </summary>
Public Delegate Sub DurationChangedEventHandler(ByVal sender As Object, ByVal e As DurationChangedEventArgs)
