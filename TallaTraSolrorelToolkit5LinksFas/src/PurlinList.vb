' Collects the MemberPurlinList groups of a PortalTransfer and carries them to and from XML
' together with a ChangeControl record. Import builds one group from each MemberPurlinList child
' node, and Export writes the groups back under a PurlinList element. The extent properties fold
' each group's extents into overall bounds. NextUniqueID scans every purlin in every group to give
' out the next numeric member id.
Imports System.Xml

Public Class PurlinList
    Inherits CollectionBase

    Private _parent As PortalTransfer
    Public Property Parent() As PortalTransfer
        Get
            Return _parent
        End Get
        Set(ByVal value As PortalTransfer)
            _parent = value
        End Set
    End Property

    Private _changeControl As ChangeControl
    Public Property ChangeControl() As ChangeControl
        Get
            Return _changeControl
        End Get
        Set(ByVal value As ChangeControl)
            _changeControl = value
        End Set
    End Property

    Public Sub New()
        ' ChangeControl exists from construction, so Import and Export can use it even when the
        ' XML has no ChangeControl node.
        _changeControl = New ChangeControl
    End Sub

    Friend Sub Import(ByVal parent As PortalTransfer, ByVal sourceNodes As XmlNodeList)
        ' Import appends to the items already held without clearing them, so calling it twice on
        ' the same list holds each group twice.
        _parent = parent
        For Each sourceNode As XmlNode In sourceNodes
            With sourceNode
                Select Case .Name
                    Case "ChangeControl"
                        _changeControl.Import(.Attributes)
                    Case "MemberPurlinList"
                        Dim newMemberPurlinList As New MemberPurlinList
                        ' Each group is linked back to this list both through Parent and as the
                        ' first Import argument before it is appended.
                        newMemberPurlinList.Parent = Me
                        newMemberPurlinList.Import(Me, .Attributes, .ChildNodes)
                        Me.Add(newMemberPurlinList)
                End Select
            End With
        Next
    End Sub

    Public Sub Export(ByVal xmlTextWriter As XmlTextWriter)
        ' With no groups nothing is written at all, not even the ChangeControl, so an empty list
        ' is absent from the output.
        If Me.Count > 0 Then
            With xmlTextWriter
                .WriteStartElement("PurlinList")
                _changeControl.Export(xmlTextWriter)
                For Each currentMemberPurlinList As MemberPurlinList In Me
                    currentMemberPurlinList.Export(xmlTextWriter)
                Next
                .WriteEndElement()
            End With
        End If
    End Sub

    Public ReadOnly Property MinimumXCoordinate_mm() As Double
        Get
            ' Starts from Double.MaxValue so the first group always lowers it, and an empty list
            ' returns that value unchanged; group minima of 1200 and 800 give 800.
            Dim minimum As Double = Double.MaxValue
            For Each Me_memberPurlinList As MemberPurlinList In Me
                minimum = Math.Min(minimum, Me_memberPurlinList.MinimumXCoordinate_mm())
            Next
            Return minimum
        End Get
    End Property

    Public ReadOnly Property MinimumYCoordinate_mm() As Double
        Get
            Dim minimum As Double = Double.MaxValue
            For Each Me_memberPurlinList As MemberPurlinList In Me
                minimum = Math.Min(minimum, Me_memberPurlinList.MinimumYCoordinate_mm())
            Next
            Return minimum
        End Get
    End Property

    Public ReadOnly Property MinimumZCoordinate_mm() As Double
        Get
            Dim minimum As Double = Double.MaxValue
            For Each Me_memberPurlinList As MemberPurlinList In Me
                minimum = Math.Min(minimum, Me_memberPurlinList.MinimumZCoordinate_mm())
            Next
            Return minimum
        End Get
    End Property

    Public ReadOnly Property MaximumXCoordinate_mm() As Double
        Get
            ' Mirrors the minimum: it starts at Double.MinValue, which an empty list returns as
            ' is.
            Dim maximum As Double = Double.MinValue
            For Each Me_memberPurlinList As MemberPurlinList In Me
                maximum = Math.Max(maximum, Me_memberPurlinList.MaximumXCoordinate_mm())
            Next
            Return maximum
        End Get
    End Property

    Public ReadOnly Property MaximumYCoordinate_mm() As Double
        Get
            Dim maximum As Double = Double.MinValue
            For Each Me_memberPurlinList As MemberPurlinList In Me
                maximum = Math.Max(maximum, Me_memberPurlinList.MaximumYCoordinate_mm())
            Next
            Return maximum
        End Get
    End Property

    Public ReadOnly Property MaximumZCoordinate_mm() As Double
        Get
            Dim maximum As Double = Double.MinValue
            For Each Me_memberPurlinList As MemberPurlinList In Me
                maximum = Math.Max(maximum, Me_memberPurlinList.MaximumZCoordinate_mm())
            Next
            Return maximum
        End Get
    End Property

    Public Default ReadOnly Property Item(ByVal index As Integer) As MemberPurlinList
        Get
            Return DirectCast(List(index), MemberPurlinList)
        End Get
    End Property

    ''' <summary>
    ''' Linear search by parent member id that returns the first match, or Nothing if no group has
    ''' that id.
    ''' </summary>
    Public Default ReadOnly Property Item(ByVal parentMemberId As String) As MemberPurlinList
        Get
            For Each currentMemberPurlinList As MemberPurlinList In Me
                If currentMemberPurlinList.ParentMemberId = parentMemberId Then
                    Return currentMemberPurlinList
                End If
            Next
            Return Nothing
        End Get
    End Property

    Public Function Add(ByVal value As MemberPurlinList) As Integer
        Return List.Add(value)
    End Function

    Public ReadOnly Property NextUniqueID() As String
        Get
            ' Every purlin id must convert with CInt, or the conversion throws. Starting at 0
            ' means an empty list yields "1", and purlin ids "3", "7" and "5" give "8". Only
            ' purlins are scanned, not other member kinds.
            Dim maxID As Integer = 0
            For Each Me_memberPurlinList As MemberPurlinList In Me
                With Me_memberPurlinList
                    For Each currentPurlin As Purlin In .Purlins
                        With currentPurlin
                            If CInt(.MemberId) > maxID Then
                                maxID = CInt(.MemberId)
                            End If
                        End With
                    Next
                End With
            Next
            Return CStr(maxID + 1)
        End Get
    End Property

End Class
