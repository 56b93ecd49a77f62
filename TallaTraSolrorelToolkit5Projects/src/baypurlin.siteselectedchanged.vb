''' <summary>
''' Handler signature for events raised with SiteSelectedChangedEventArgs and their sender.
''' </summary>
Public Delegate Sub SiteSelectedChangedEventHandler(ByVal sender As Object, ByVal e As SiteSelectedChangedEventArgs)
