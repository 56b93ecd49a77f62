''' <summary>
''' Handler signature for events raised with BuildingOrientationUnknownChangedEventArgs and their
''' sender.
''' </summary>
Public Delegate Sub BuildingOrientationUnknownChangedEventHandler(ByVal sender As Object, ByVal e As BuildingOrientationUnknownChangedEventArgs)
