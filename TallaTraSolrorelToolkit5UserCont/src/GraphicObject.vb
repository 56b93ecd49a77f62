Partial Public MustInherit Class GraphicObject

    ''' <summary>
    ''' The other constructors start here. A new shape is visible and allows every action until
    ''' the host turns one off.
    ''' </summary>
    Protected Sub New()
        _visible = True
        _allowRotation = True
        _allowMove = True
        _allowSelection = True
        _allowHighlight = True
        _allowDelete = True
    End Sub

End Class
