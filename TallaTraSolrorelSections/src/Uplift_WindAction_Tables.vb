' Holds a lookup table of wind uplift modification factors read from XML. Each row is keyed by a
' restraint count, a section reference and a breakpoint span, and it carries a modification factor
' and a centres value. The collection's Import turns every source node into one row by position.
' The keyed indexer and SectionSupported then scan the rows linearly for exact matches.
Imports System.Xml

Public Class WindUpliftModificationFactors
    Inherits System.Collections.CollectionBase

    Public Sub New()

    End Sub

    Default Public ReadOnly Property Item(ByVal index As Integer) As WindUpliftModificationFactor
        Get
            Return CType(Me.List(index), WindUpliftModificationFactor)
        End Get

    End Property

    Default Public ReadOnly Property Item(ByVal numberOfRestraints As Integer, ByVal sectionReference As String, ByVal breakPointSpan_LB_m As Double) As WindUpliftModificationFactor
        Get
            ' All three keys must match exactly, and the first matching row wins. Spans are
            ' compared as Doubles with =, so a computed span of 5.9999999 does not find a row
            ' stored as 6. If nothing matches, the indexer returns Nothing.
            For Each uiLT As WindUpliftModificationFactor In Me
                With uiLT
                    If .NumberOfRestraints = numberOfRestraints AndAlso _
                    .SectionReference = sectionReference AndAlso _
                    .BreakpointSpan_m = breakPointSpan_LB_m Then
                        Return uiLT
                    End If
                End With
            Next
            Return Nothing
        End Get

    End Property

    Public Function Add(ByVal value As WindUpliftModificationFactor) As Integer
        Return MyBase.List.Add(value)

    End Function

    Public Function SectionSupported(ByVal sectionReference As String) As Boolean
        ' True as soon as any row has this reference, whatever its restraint count or span.
        For Each windUplift As WindUpliftModificationFactor In Me
            If windUplift.SectionReference = sectionReference Then
                Return True
            End If
        Next
        Return False

    End Function

    Friend Sub Import(ByVal sourceNodes As XmlNodeList)
        ' Rows are appended in node order, and no check is made for duplicate keys.
        For Each thisNode As XmlNode In sourceNodes
            With thisNode
                Dim uiLT As New WindUpliftModificationFactor
                uiLT.Import(.ChildNodes)
                Me.Add(uiLT)

            End With
        Next
    End Sub

End Class

Public Class WindUpliftModificationFactor
    Private _numberOfRestraints As Integer

    Private _sectionReference As String

    Private _breakpointSpan_m As Double
    Private _sectionModification_factor As Double

    Private _specificCentresRequirement_m As Double

    Public Property NumberOfRestraints() As Integer
        Get
            Return _numberOfRestraints
        End Get
        Set(ByVal value As Integer)
            _numberOfRestraints = value
        End Set
    End Property

    Public Property SectionReference() As String
        Get
            Return _sectionReference
        End Get
        Set(ByVal value As String)
            _sectionReference = value
        End Set
    End Property

    Public Property BreakpointSpan_m() As Double
        Get
            Return _breakpointSpan_m
        End Get
        Set(ByVal value As Double)
            _breakpointSpan_m = value
        End Set
    End Property

    Public Property SectionModification_factor() As Double
        Get
            Return _sectionModification_factor
        End Get
        Set(ByVal value As Double)
            _sectionModification_factor = value
        End Set
    End Property

    Public Property SpecificCentresRequirement_m() As Double
        Get
            Return _specificCentresRequirement_m
        End Get
        Set(ByVal value As Double)
            _specificCentresRequirement_m = value
        End Set
    End Property

    Friend Sub Import(ByVal sourceNodes As XmlNodeList)
        ' Parsing is purely positional and ignores element names. Child 0 holds the restraint
        ' count. Child 1 is the outer fibre node, which holds the reference at child 0 and the
        ' breakpoint node at child 1. A missing node raises an exception rather than leaving a
        ' default.
        Dim outerFibreNode As XmlNode

        ' CInt parses with the current culture and rounds fractional text to the nearest integer,
        ' with halves going to even, so "2.5" gives 2.
        _numberOfRestraints = CInt(sourceNodes.Item(0).InnerText)

        outerFibreNode = sourceNodes.Item(1)
        _sectionReference = outerFibreNode.ChildNodes(0).InnerText
        ' Trimming lets padded text in the file still match the exact = comparisons in the
        ' collection's lookups.
        _sectionReference = _sectionReference.Trim()
        ' there are 3 "sub-nodes" to the breakpoint node of the "outer fibre" node:
        'breakpoint span -> sub-node 0
        'Sectional modification factor -> sub-node 1
        'Specific centre requirement -> Sub-node 2
        Dim uiLTBreakpointNode As XmlNode = outerFibreNode.ChildNodes(1)
        ' The invariant culture makes "6.5" read as 6.5 even on a machine whose decimal separator
        ' is a comma.
        _breakpointSpan_m = Double.Parse(uiLTBreakpointNode.ChildNodes(0).InnerText, System.Globalization.CultureInfo.InvariantCulture)
        _sectionModification_factor = Double.Parse(uiLTBreakpointNode.ChildNodes(1).InnerText, System.Globalization.CultureInfo.InvariantCulture)
        _specificCentresRequirement_m = Double.Parse(uiLTBreakpointNode.ChildNodes(2).InnerText, System.Globalization.CultureInfo.InvariantCulture)
        uiLTBreakpointNode = Nothing
        outerFibreNode = Nothing

    End Sub

End Class
