' Stand-in for the CAD host, not its code: the editor writes to the console and keeps the implied
' (pickfirst) selection.
Imports Autodesk.AutoCAD.DatabaseServices

Namespace Autodesk.AutoCAD.EditorInput

    Public Enum PromptStatus
        [Error]
        OK
    End Enum

    Public Enum LispDataType
        SelectionSet = 5007
    End Enum

    Public Class SelectionSet
        Private ReadOnly m_ids As ObjectId()

        Private Sub New(ByVal ids As ObjectId())
            m_ids = ids
        End Sub

        Public Shared Function FromObjectIds(ByVal ids As ObjectId()) As SelectionSet
            Return New SelectionSet(ids)
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return m_ids.Length
            End Get
        End Property

        ''' <summary>Names the entities by their handles, in hexadecimal.</summary>
        Public Overrides Function ToString() As String
            Return "<Selection set: " & String.Join(" ", m_ids.Select(Function(id) Hex(id.Handle))) & ">"
        End Function
    End Class

    Public Class PromptSelectionResult
        Public ReadOnly Property Status As PromptStatus
        Public ReadOnly Property Value As SelectionSet

        Friend Sub New(ByVal value As SelectionSet)
            Me.Value = value
            Status = If(value Is Nothing, PromptStatus.Error, PromptStatus.OK)
        End Sub
    End Class

    Public Class Editor
        Private m_implied As SelectionSet

        Public Sub WriteMessage(ByVal message As String)
            Console.Write(message)
        End Sub

        ' No renderer is rebuilt: there is no view to read or redraw.
        Public Function GetCurrentView() As ViewTableRecord
            Return New ViewTableRecord
        End Function

        Public Sub UpdateScreen()
        End Sub

        Public Function SelectImplied() As PromptSelectionResult
            Return New PromptSelectionResult(m_implied)
        End Function

        ' There is no pointing device to pick objects with, so the prompt ends with nothing picked.
        Public Function GetSelection() As PromptSelectionResult
            Return New PromptSelectionResult(Nothing)
        End Function

        Public Sub SetImpliedSelection(ByVal ids As ObjectId())
            SetImpliedSelection(If(ids Is Nothing, Nothing, SelectionSet.FromObjectIds(ids)))
        End Sub

        ''' <summary>Keeps the set gripped and shows it, as the grips on the screen would.</summary>
        Public Sub SetImpliedSelection(ByVal selectionSet As SelectionSet)
            m_implied = selectionSet
            If selectionSet IsNot Nothing Then WriteMessage(vbLf & "Gripped: " & selectionSet.ToString())
        End Sub
    End Class

End Namespace
