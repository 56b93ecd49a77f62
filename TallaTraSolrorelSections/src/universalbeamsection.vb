Imports TallaTra.Drawing

'*** UniversalBeamSection ***

Public Class UniversalBeamSection

    Inherits UniversalSection

End Class
