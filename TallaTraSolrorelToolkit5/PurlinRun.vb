Imports TallaTra.Configuration
Imports TallaTra.Solrorel.Toolkit5.Projects

''' <summary>
''' The values Bays.AddPurlinRun takes, offered to the user before a run is added to the along
''' bays of a frame. Frame and bay numbers are 1-based.
''' </summary>
Public Class PurlinRun
  Public Property FrameNumber As Integer = 1
  Public Property StartBayNumber As Integer = 1
  Public Property SystemType As BayPurlin.SystemTypes = BayPurlin.SystemTypes.DoubleSpanSleeved
  Public Property NumberOfBaySpans As Integer = 1
  Public Property StartBaySpanType As BayPurlin.SpanTypes = BayPurlin.SpanTypes.DoubleSpan
  Public Property BayPosition As BayPurlin.BayPositions = BayPurlin.BayPositions.LeftHand
  Public Property DistanceFromType As BayPurlin.DistanceFromTypes = BayPurlin.DistanceFromTypes.EavesToApexOnSlope
  Public Property Distance_mm As Double = 1000
  Public Property RestrictSectionSelection As Boolean = False
  Public Property RestrictToSectionDepth As Integer = 235
  Public Property DeflectionLimit_Downward As Integer = CInt(ApplicationSettings.SharedInstance("DeflectionLimit_Downward", "180").Value)
  Public Property DeflectionLimit_Upward As Integer = CInt(ApplicationSettings.SharedInstance("DeflectionLimit_Upward", "150").Value)
  Public Property RafterStays As Boolean = False
End Class
