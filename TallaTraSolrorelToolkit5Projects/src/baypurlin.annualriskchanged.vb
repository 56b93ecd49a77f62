''' <summary>
''' Handler signature for events raised with AnnualRiskChangedEventArgs and their sender.
''' </summary>
Public Delegate Sub AnnualRiskChangedEventHandler(ByVal sender As Object, ByVal e As AnnualRiskChangedEventArgs)
