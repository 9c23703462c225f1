' Stand-in for the CAD host, not its code: an in-memory drawing database of entities in model space.
Imports System.Collections.ObjectModel
Imports Autodesk.AutoCAD.ApplicationServices

Namespace Autodesk.AutoCAD.DatabaseServices

    Public Enum OpenMode
        ForRead
    End Enum

    ''' <summary>An object's handle in its database; 0 is the null id.</summary>
    Public Structure ObjectId
        Friend ReadOnly Handle As Long

        Friend Sub New(ByVal handle As Long)
            Me.Handle = handle
        End Sub
    End Structure

    Public Class DBObject
        Public ReadOnly Property ObjectId As ObjectId

        Friend Sub New(ByVal id As ObjectId)
            ObjectId = id
        End Sub
    End Class

    Public Class Entity
        Inherits DBObject
        Friend IsHighlighted As Boolean

        Friend Sub New(ByVal id As ObjectId)
            MyBase.New(id)
        End Sub

        Public Sub Highlight()
            ' Only a flag is set here, and nothing is redrawn, unlike AutoCAD, which shows the
            ' entity highlighted on screen.
            IsHighlighted = True
        End Sub

        Public Sub Unhighlight()
            IsHighlighted = False
        End Sub
    End Class

    Public Class BlockTable
        Inherits DBObject
        Friend ReadOnly Records As New Dictionary(Of String, ObjectId)(StringComparer.OrdinalIgnoreCase)

        Friend Sub New(ByVal id As ObjectId)
            MyBase.New(id)
        End Sub

        Default Public ReadOnly Property Item(ByVal name As String) As ObjectId
            Get
                ' A name that is not in the table throws the dictionary's KeyNotFoundException,
                ' unlike AutoCAD, which throws its own runtime exception.
                Return Records(name)
            End Get
        End Property
    End Class

    Public Class BlockTableRecord
        Inherits DBObject
        Implements IEnumerable(Of ObjectId)
        Public Shared ReadOnly ModelSpace As String = "*Model_Space"
        Friend ReadOnly Entities As New List(Of ObjectId)

        Friend Sub New(ByVal id As ObjectId)
            MyBase.New(id)
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of ObjectId) Implements IEnumerable(Of ObjectId).GetEnumerator
            Return Entities.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    ''' <summary>Handles 1 and 2 hold the block table and model space; entities take the others.</summary>
    Public Class Database
        Friend ReadOnly Objects As New Dictionary(Of ObjectId, DBObject)
        Friend ReadOnly ODTables As New Autodesk.Gis.Map.ObjectData.Tables
        Friend ReadOnly ModelSpace As New BlockTableRecord(New ObjectId(2))
        Public ReadOnly Property BlockTableId As New ObjectId(1)
        Public ReadOnly Property TransactionManager As TransactionManager

        Friend Sub New()
            TransactionManager = New TransactionManager(Me)
            Dim table As New BlockTable(BlockTableId)
            table.Records.Add(BlockTableRecord.ModelSpace, ModelSpace.ObjectId)
            Objects.Add(BlockTableId, table)
            Objects.Add(ModelSpace.ObjectId, ModelSpace)
        End Sub

        Friend Function AddEntity(ByVal handle As Long) As ObjectId
            Dim id As New ObjectId(handle)
            Objects.Add(id, New Entity(id))
            ModelSpace.Entities.Add(id)
            Return id
        End Function
    End Class

    Public Class Transaction
        Implements IDisposable
        Private ReadOnly m_database As Database

        Friend Sub New(ByVal database As Database)
            m_database = database
        End Sub

        Public Function GetObject(ByVal id As ObjectId, ByVal mode As OpenMode) As DBObject
            ' The open mode is ignored and the object is never marked open, so writing to an
            ' object got ForRead goes unchecked, unlike AutoCAD, which refuses it. An unknown id
            ' throws KeyNotFoundException rather than AutoCAD's own error.
            Return m_database.Objects(id)
        End Function

        ' Objects are changed in place, so there is nothing to write back or roll back.
        Public Sub Commit()
        End Sub

        Public Sub Abort()
        End Sub

        ''' <summary>
        ''' Nothing is aborted here, unlike AutoCAD, where disposing a transaction that was not
        ''' committed rolls it back.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class ObjectIdCollection
        Inherits Collection(Of ObjectId)
        Implements IDisposable

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class DBObjectCollection
        Inherits Collection(Of DBObject)
    End Class

    Public Class ViewTableRecord
        Implements IDisposable

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Structure TypedValue
        Public ReadOnly Property Value As Object

        ' The start reads the value's own type, so the Lisp type code is not kept.
        Public Sub New(ByVal typeCode As Integer, ByVal value As Object)
            Me.Value = value
        End Sub
    End Structure

    Public Class ResultBuffer
        Private ReadOnly m_values As TypedValue()

        Public Sub New(ByVal ParamArray values As TypedValue())
            m_values = values
        End Sub

        Public Function AsArray() As TypedValue()
            Return m_values
        End Function
    End Class

End Namespace
