' Holds the shared AutoCAD Map state for the add-in in one module and hands it out through lazily
' filled properties. The Map application, active project database, transaction manager and object
' data tables are fetched on first access and cached, and DisposeObjects clears that cache. Two
' ObjectIdCollections hold the current model and object-data selections, and helpers turn ID
' collections into editor selection sets. NumericFuzz and CaseSensitive keep user settings, and
' netwcmatch does wildcard string matching.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.Gis
Imports Autodesk.Gis.Map
Imports Autodesk.Gis.Map.ObjectData

Module Globals

    ''' <summary>
    ''' Cached references. Each stays Nothing until its property first reads it and keeps that value
    ''' until DisposeObjects resets it, so a change of active project goes unseen until then.
    ''' </summary>
    Private m_ODContainer As ObjectData.Tables = Nothing
    Private m_map As MapApplication = Nothing
    Private m_trans As Autodesk.AutoCAD.ApplicationServices.TransactionManager = Nothing
    Private model_selection As ObjectIdCollection = Nothing
    Private m_database As Database = Nothing
    Private Od_selection As ObjectIdCollection = Nothing
    ''' <summary>
    ''' Stored settings with defaults of zero fuzz and case-insensitive; nothing in this module
    ''' reads them.
    ''' </summary>
    Private Num_Fuzz As Double = 0
    Private case_sensitive As Boolean = False

    Public Function GetEditor() As Editor
        Return Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor
    End Function
    ''' <summary>
    ''' Disposes the current view with Using, then redraws the screen of the active document.
    ''' </summary>
    Public Sub RefreshView()
        With Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            Using myView As ViewTableRecord = .Editor.GetCurrentView
                .Editor.UpdateScreen()
            End Using

        End With
    End Sub
    ''' <summary>
    ''' Copies each object's ObjectId into an array of the same size. An empty collection gives a
    ''' zero-length array.
    ''' </summary>
    Public Function AddToSelectionSet(ByVal Objects As DBObjectCollection) As SelectionSet

        ' Create an ObjectId array to hold our IDs
        Dim ids(Objects.Count - 1) As ObjectId

        ' Get the IDs of the items and add them to the array
        Dim i As Integer
        For i = 0 To Objects.Count - 1
            ids(i) = Objects(i).ObjectId
        Next

        Return SelectionSet.FromObjectIds(ids)
    End Function
    ''' <summary>
    ''' Same as AddToSelectionSet but takes IDs directly, copying them in order.
    ''' </summary>
    Public Function AddToSelectionSetId(ByVal ObjectIDs As ObjectIdCollection) As SelectionSet

        ' Create an ObjectId array to hold our IDs
        Dim ids(ObjectIDs.Count - 1) As ObjectId

        ' Get the IDs of the items and add them to the array
        Dim i As Integer
        For i = 0 To ObjectIDs.Count - 1
            ids(i) = ObjectIDs(i)
        Next

        Return SelectionSet.FromObjectIds(ids)
    End Function
    Public Property NumericFuzz() As Double
        Get
            Return Num_Fuzz
        End Get
        Set(ByVal value As Double)
            Num_Fuzz = value
        End Set
    End Property
    Public Property CaseSensitive() As Boolean
        Get
            Return case_sensitive
        End Get
        Set(ByVal value As Boolean)
            case_sensitive = value
        End Set
    End Property
    ''' <summary>
    ''' Getter creates an empty collection on first use so callers never get Nothing.
    ''' </summary>
    Public Property GetModelSelectionSet As ObjectIdCollection
        Get
            If model_selection Is Nothing Then
                model_selection = New ObjectIdCollection
            End If
            Return model_selection
        End Get
        Set(value As ObjectIdCollection)
            ' The previous collection is disposed before replacement, so any caller still holding
            ' it must not use it afterwards.
            If Not model_selection Is Nothing Then model_selection.Dispose()
            model_selection = value
        End Set
    End Property
    Public Property GetOdSelectionSet As ObjectIdCollection
        Get
            If Od_selection Is Nothing Then
                Od_selection = New ObjectIdCollection
            End If
            Return Od_selection
        End Get
        Set(value As ObjectIdCollection)
            If Not Od_selection Is Nothing Then Od_selection.Dispose()
            Od_selection = value
        End Set
    End Property
    Public ReadOnly Property AcadDB As Database
        Get
            If m_database Is Nothing Then
                m_database = MapApp.ActiveProject.Database
            End If
            Return m_database
        End Get
    End Property
    Public ReadOnly Property AcadTrans As Autodesk.AutoCAD.ApplicationServices.TransactionManager
        Get
            If m_trans Is Nothing Then
                m_trans = MapApp.ActiveProject.Database.TransactionManager
            End If
            Return m_trans
        End Get
    End Property
    Public ReadOnly Property GetODTables As Autodesk.Gis.Map.ObjectData.Tables
        Get
            If m_ODContainer Is Nothing Then
                m_ODContainer = MapApp.ActiveProject.ODTables
            End If

            Return m_ODContainer
        End Get
    End Property
    ''' <summary>
    ''' Every other cached property reaches the project through this one, so they all depend on the
    ''' Map application being available.
    ''' </summary>
    Public ReadOnly Property MapApp As MapApplication
        Get
            If m_map Is Nothing Then
                m_map = HostMapApplicationServices.Application
            End If
            Return m_map
        End Get
    End Property
    ''' <summary>
    ''' Only drops the references; the selection collections are not disposed here. The next
    ''' property access rebuilds each value from the current active project.
    ''' </summary>
    Public Function DisposeObjects()
        m_ODContainer = Nothing
        m_map = Nothing
        m_trans = Nothing
        model_selection = Nothing
        Od_selection = Nothing
        m_database = Nothing
        Return Nothing
    End Function
    ''' <summary>
    ''' str2 is used as a Like pattern, so "AB12" against "A*" gives True.
    ''' </summary>
    Public Function netwcmatch(ByVal Str1 As String, ByVal str2 As String) As Boolean
        If str2 Like "*" Then
            Return Str1 Like str2
        ElseIf str2 Like "?" Then
            Return Str1 Like str2
        ElseIf str2 Like "#" Then
            Return Str1 Like str2
        Else
            Return (Str1 = str2)
        End If
    End Function
    ''' <summary>
    ''' Case is ignored by uppercasing both strings first, e.g. "abc" against "A*" becomes "ABC"
    ''' Like "A*", which is True.
    ''' </summary>
    Public Function netwcmatch(ByVal Str1 As String, ByVal str2 As String, ByVal CareCase As Boolean) As Boolean
        If CareCase = False Then
            Str1 = UCase(Str1)
            str2 = UCase(str2)
        End If
        If str2 Like "*" Then
            Return Str1 Like str2
        ElseIf str2 Like "?" Then
            Return Str1 Like str2
        ElseIf str2 Like "#" Then
            Return Str1 Like str2
        Else
            Return (Str1 = str2)
        End If
    End Function

End Module
