''' <summary>
''' Converters of the BayPurlin values shown in the property grid: each converts its value to and
''' from the member's name and offers the members as a drop-down list.
''' </summary>
Public Class RafterStayConverter : Inherits System.ComponentModel.BooleanConverter
End Class

Public Class DistanceFromConverter : Inherits System.ComponentModel.EnumConverter
  Public Sub New()
    MyBase.New(GetType(BayPurlin.DistanceFromTypes))
  End Sub
End Class

Public Class SpanTypeConverter : Inherits System.ComponentModel.EnumConverter
  Public Sub New()
    MyBase.New(GetType(BayPurlin.SpanTypes))
  End Sub
End Class

Public Class BayLocationsConverter : Inherits System.ComponentModel.EnumConverter
  Public Sub New()
    MyBase.New(GetType(BayPurlin.BayLocations))
  End Sub
End Class

Public Class BayPositionConverter : Inherits System.ComponentModel.EnumConverter
  Public Sub New()
    MyBase.New(GetType(BayPurlin.BayPositions))
  End Sub
End Class
