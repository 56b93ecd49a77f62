Imports TallaTra.Drawing

Public Class DrawingTests

  <Fact>
  Public Sub LineAngleAndLength()
    Dim line As New Line2DF(New PointF(0, 0), New PointF(3, 4))
    Assert.Equal(5.0F, line.LengthF, 3)
  End Sub

End Class
