''' <summary>
''' Handler signature for events raised with StartMonthChangedEventArgs and their sender.
''' </summary>
Public Delegate Sub StartMonthChangedEventHandler(ByVal sender As Object, ByVal e As StartMonthChangedEventArgs)
