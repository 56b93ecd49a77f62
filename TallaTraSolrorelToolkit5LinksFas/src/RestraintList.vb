Imports System.Xml

#Region "RestraintList Collection"
''' <summary>
''' Container object for MemberRestraintList objects
''' </summary>
Public Class RestraintList
    Inherits CollectionBase

    Private _parent As PortalTransfer
    Private _changeControl As New ChangeControl

#Region "Properties"
    ''' <summary>
    ''' Parent object
    ''' </summary>
    Public Property Parent() As PortalTransfer
        Get
            Return _parent
        End Get
        Set(ByVal value As PortalTransfer)
            _parent = value
        End Set
    End Property

    ''' <summary>
    ''' Change Control object
    ''' </summary>
    Public Property ChangeControl() As ChangeControl
        Get
            Return _changeControl
        End Get
        Set(ByVal value As ChangeControl)
            _changeControl = value
        End Set
    End Property

#End Region
#Region "Import/Export"
    ''' <summary>
    ''' Imports a list of MemberRestraintList objects from an XMLNodeList object
    ''' </summary>
    ''' <param name="parent">Parent PortalTransfer object</param>
    ''' <param name="sourceNodes">XmlNodeList object containing a list of nodes</param>
    Friend Sub Import(ByVal parent As PortalTransfer, ByVal sourceNodes As XmlNodeList)
        ' Stores the parent even when sourceNodes is empty.
        _parent = parent
        ' Nodes with any other name are skipped. Existing entries are not cleared, so a second
        ' import appends.
        For Each sourceNode As XmlNode In sourceNodes
            With sourceNode
                Select Case .Name
                    Case "ChangeControl"
                        ' Loads the attributes into the existing ChangeControl object rather
                        ' than replacing it.
                        Me._changeControl.Import(.Attributes)
                    Case "MemberRestraintList"
                        Dim RestraintList As New MemberRestraintList
                        RestraintList.Import(.Attributes, .ChildNodes)
                        Me.Add(RestraintList)
                End Select
            End With
        Next
    End Sub

    ''' <summary>
    ''' Exports the collection to an XmlTextWriter object
    ''' </summary>
    Public Sub Export(ByVal xmlTextWriter As XmlTextWriter)
        ' An empty list writes nothing, not even the ChangeControl block.
        If Me.Count > 0 Then
            With xmlTextWriter
                .WriteStartElement("RestraintList")
                ' Add ChangeControl block
                _changeControl.Export(xmlTextWriter)

                For Each restraintList As MemberRestraintList In Me
                    restraintList.Export(xmlTextWriter)
                Next
                .WriteEndElement()
            End With
        End If
    End Sub
#End Region
#Region "Collection Wrapper"
    ''' <summary>
    ''' Access to a member via index
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal index As Integer) As MemberRestraintList
        Get
            ' An index outside 0 to Count - 1 throws ArgumentOutOfRangeException from the
            ' underlying list.
            Return CType(Me.List(index), MemberRestraintList)
        End Get
    End Property

    ''' <summary>
    ''' Access to a member via a key
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal parentMemberId As String) As MemberRestraintList
        Get

            ' Linear search. The first match wins, so duplicate ParentMemberId values shadow
            ' later entries.
            For Each restraintList As MemberRestraintList In Me
                If restraintList.ParentMemberId = parentMemberId Then
                    Return restraintList
                End If
            Next

            ' Returns Nothing when no entry matches, so callers must test the result.
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Adds a MemberRestraintList object into the collection
    ''' </summary>
    Public Function Add(ByVal value As MemberRestraintList) As Integer
        Return MyBase.List.Add(value)
    End Function

#End Region
End Class
#End Region
