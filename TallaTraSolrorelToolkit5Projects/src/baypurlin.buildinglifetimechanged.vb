''' <summary>
''' Handler signature for events raised with BuildingLifetimeChangedEventArgs and their sender.
''' </summary>
Public Delegate Sub BuildingLifetimeChangedEventHandler(ByVal sender As Object, ByVal e As BuildingLifetimeChangedEventArgs)
