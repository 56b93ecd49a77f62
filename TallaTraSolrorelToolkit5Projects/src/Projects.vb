' Keeps a most-recent-first list of ProjectHeader entries, with one entry per ProjectPath, and
' stores that list as XML. Add moves an existing entry with the same path to the front. Load
' merges a saved list into this one through Add, and Save overwrites the whole file.
Imports System.Xml.Serialization
Imports System.IO

Public Class Projects
    Inherits System.Collections.CollectionBase
    Default Public Overloads ReadOnly Property Item(ByVal index As Integer) As ProjectHeader
        Get
            Return CType(Me.List(index), ProjectHeader)
        End Get
    End Property
    ''' <summary>
    ''' Removes at most one entry with the same ProjectPath and inserts the new one at index 0, so
    ''' the return value is always 0; Exit For leaves the loop straight after Remove, before the
    ''' enumerator can step over the changed list.
    ''' </summary>
    Public Function Add(ByVal value As ProjectHeader) As Integer
        For Each existingHeader As ProjectHeader In Me
            If existingHeader.ProjectPath = value.ProjectPath Then
                Me.List.Remove(existingHeader)
                Exit For
            End If
        Next
        Me.List.Insert(0, value)
        Return 0
    End Function

    Public ReadOnly Property ProjectPath(ByVal index As Integer) As String
        Get
            Return Me.Item(index).ProjectPath
        End Get
    End Property

    Public ReadOnly Property ProjectItem(ByVal index As Integer) As Project
        Get
            Dim path As String = Me.Item(index).ProjectPath
            ' Loads the Project from disk on every read; the result is not cached.
            Return Project.Load(path)
        End Get
    End Property

    Public Sub Load(ByVal projectsPath As String)
        If File.Exists(projectsPath) Then
            Dim fs As New FileStream(projectsPath, FileMode.OpenOrCreate, _
                FileAccess.Read, FileShare.Read)
            Dim xs As New XmlSerializer(GetType(Projects))
            Dim loadedProjects As Projects = Nothing
            Try
                loadedProjects = CType(xs.Deserialize(fs), Projects)
            Finally
                fs.Close()
            End Try
            ' Each Add inserts at the front, so the loaded entries end up in reverse order, and
            ' any loaded path already in this list moves ahead of the existing entries.
            For Each header As ProjectHeader In loadedProjects
                Me.Add(header)
            Next
        End If
    End Sub


    Public Sub Save(ByVal projectsPath As String)
        Dim fs As New FileStream(projectsPath, FileMode.Create, FileAccess.Write, FileShare.None)
        Dim xs As New XmlSerializer(GetType(Projects))
        Try
            xs.Serialize(fs, Me)
        Finally
            fs.Close()
        End Try
    End Sub

End Class
