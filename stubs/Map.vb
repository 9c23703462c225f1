' Stand-in for the CAD host, not its code: the Map application, its project, and Object Data tables
' whose records are attached to entities.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.Globalization
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices

Namespace Autodesk.Gis.Map

    Public NotInheritable Class HostMapApplicationServices
        Public Shared ReadOnly Property Application As New MapApplication
    End Class

    Public Class MapApplication
        ' The project follows the active document.
        Public ReadOnly Property ActiveProject As ProjectModel
            Get
                Return New ProjectModel(Core.Application.DocumentManager.MdiActiveDocument)
            End Get
        End Property

        Public Function GetDocument(ByVal project As ProjectModel) As Document
            Return project.Document
        End Function
    End Class

    Public Class ProjectModel
        Friend ReadOnly Document As Document

        Friend Sub New(ByVal document As Document)
            Me.Document = document
        End Sub

        Public ReadOnly Property Database As Database
            Get
                Return Document.Database
            End Get
        End Property

        Public ReadOnly Property ODTables As ObjectData.Tables
            Get
                Return Document.Database.ODTables
            End Get
        End Property
    End Class

    Public Class MapException
        Inherits Exception
        Public ReadOnly Property ErrorCode As Integer

        Public Sub New(ByVal errorCode As Integer, ByVal message As String)
            MyBase.New(message)
            Me.ErrorCode = errorCode
        End Sub
    End Class

End Namespace

Namespace Autodesk.Gis.Map.Constants

    Public Enum OpenMode
        OpenForRead
    End Enum

    Public Enum DataType
        ''' <summary>
        ''' Only three field types exist here, while Map also has a point type.
        ''' </summary>
        [Integer]
        Real
        Character
    End Enum

End Namespace

Namespace Autodesk.Gis.Map.Utilities

    Public Class MapValue
        Public ReadOnly Property Type As Constants.DataType
        Private ReadOnly m_value As Object

        ''' <summary>Reads the value from its text in the drawing file.</summary>
        Friend Sub New(ByVal type As Constants.DataType, ByVal text As String)
            Me.Type = type
            Select Case type
                Case Constants.DataType.Integer : m_value = Integer.Parse(text, CultureInfo.InvariantCulture)
                Case Constants.DataType.Real : m_value = Double.Parse(text, CultureInfo.InvariantCulture)
                Case Else : m_value = text
            End Select
        End Sub

        Public ReadOnly Property Int32Value As Integer
            Get
                Return m_value
            End Get
        End Property

        Public ReadOnly Property DoubleValue As Double
            Get
                Return m_value
            End Get
        End Property

        Public ReadOnly Property StrValue As String
            Get
                Return m_value
            End Get
        End Property
    End Class

End Namespace

Namespace Autodesk.Gis.Map.ObjectData

    Public Class Tables
        ' Object not found, the error code that FormSelectParTable checks for.
        Private Const ObjectNotFound As Integer = 3
        Private ReadOnly m_tables As New Dictionary(Of String, Table)

        Friend Sub Add(ByVal name As String, ByVal table As Table)
            m_tables.Add(name, table)
        End Sub

        Public Function GetTableNames() As StringCollection
            Dim names As New StringCollection
            names.AddRange(m_tables.Keys.ToArray())
            Return names
        End Function

        Default Public ReadOnly Property Item(ByVal name As String) As Table
            Get
                If Not m_tables.ContainsKey(name) Then Throw New MapException(ObjectNotFound, "No Object Data table " & name)
                Return m_tables(name)
            End Get
        End Property
    End Class

    Public Class Table
        Public ReadOnly Property FieldDefinitions As New FieldDefinitions
        Private ReadOnly m_records As New List(Of KeyValuePair(Of ObjectId, Record))

        Friend Sub AddRecord(ByVal id As ObjectId, ByVal record As Record)
            m_records.Add(New KeyValuePair(Of ObjectId, Record)(id, record))
        End Sub

        ''' <summary>The records attached to the object, from the given index on.</summary>
        Public Function GetObjectTableRecords(ByVal firstIndex As Integer, ByVal id As ObjectId, ByVal mode As Constants.OpenMode, ByVal openReadOnly As Boolean) As Records
            Dim found As New Records
            ' The open mode and read-only flag are ignored, and records come back in the order the
            ' drawing file listed them, so nothing can be opened for writing as in Map.
            For Each pair In m_records.Where(Function(p) p.Key.Equals(id)).Skip(firstIndex)
                found.Add(pair.Value)
            Next
            Return found
        End Function
    End Class

    Public Class FieldDefinition
        Public ReadOnly Property Name As String
        Friend ReadOnly Type As Constants.DataType

        Friend Sub New(ByVal name As String, ByVal type As Constants.DataType)
            Me.Name = name
            Me.Type = type
        End Sub
    End Class

    Public Class FieldDefinitions
        Inherits Collection(Of FieldDefinition)
    End Class

    ''' <summary>One value a field, in the order of the table's field definitions.</summary>
    Public Class Record
        Inherits Collection(Of Utilities.MapValue)
    End Class

    Public Class Records
        Inherits Collection(Of Record)
        Implements IDisposable

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace
