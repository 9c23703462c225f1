Imports System
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Namespace DalviTor
''' <summary>
''' Entry points: the ODSelect command and two Lisp functions that return the matching objects as a
''' selection set, or nil when none match.
''' </summary>
Public Class MyCommands

    ' Commande Autocad pour ouvrir la forme de sélection
    <Autodesk.AutoCAD.Runtime.CommandMethod("ODSelect")> _
    Public Sub ODSelect()
        Dim MyForm As New FormSelectParTable
        ' Shown modally, so the command waits for the dialog to close before the form is released.
        Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(MyForm)
        MyForm.Close()

        ' full release
        MyForm.Dispose() : MyForm = Nothing
        DisposeObjects() ' full release

    End Sub


    <LispFunction("SelParTablelsp")>
    Public Function SelParTablelsp(ByVal rbfArgs As ResultBuffer) As ResultBuffer

        ' On récupère les arguments déclarés dans le résultat
        Dim lstArgs As Array = rbfArgs.AsArray

        ' On récupère le 1er argument
        Dim TypeVal As TypedValue = lstArgs.GetValue(0)
        Dim myTable As String = TypeVal.Value
        Dim MyClassV As New selectpartablecls
        MyClassV.SelectParTable(myTable)

        ' Récupérer la sélection et la renvoyer au lisp
        Dim ObjS As New ObjectIdCollection
        ' Read only after the search, since the matching objects come back through shared state
        ' rather than a return value.
        ObjS = GetOdSelectionSet

        ' cherche la fin de la sélection
        Dim icount As Integer
        icount = ObjS.Count
        If icount = 0 Then
            ' Returning Nothing gives nil to the Lisp caller.
            SelParTablelsp = Nothing
        Else
            Dim sset As SelectionSet = Nothing
            If icount > 0 Then
                sset = AddToSelectionSetId(ObjS)
            End If
            Dim args(0) As TypedValue

            args(0) = New TypedValue(LispDataType.SelectionSet, sset)

            SelParTablelsp = New ResultBuffer(args)

        End If

        RefreshView() ' rafrachir la fenetre

        DisposeObjects()

    End Function

    <LispFunction("SelParODValLsp")>
    Public Function SelParODValLsp(ByVal rbfArgs As ResultBuffer) As ResultBuffer

        ' On récupère les arguments déclarés dans le résultat
        Dim lstArgs As Array = rbfArgs.AsArray

        ' nombre d'argument total
        Dim maxArg As Integer = lstArgs.GetUpperBound(0)
        ' On récupère le 1er argument
        Dim TypeVal As TypedValue = lstArgs.GetValue(0)
        Dim myTable As String = TypeVal.Value

        TypeVal = lstArgs.GetValue(1)
        Dim myChamp As String = TypeVal.Value

        TypeVal = lstArgs.GetValue(2)
        Dim myVal As Object = TypeVal.Value

        ' Variable facultative 
        ' option Numeric Fuzz ou caseSensitive
        If (maxArg > 2) Then
            ' Variable facultative option
            ' Either double or boolean (true= case sensitive, defaut = non case sensitive)
            TypeVal = lstArgs.GetValue(3)
            Dim myOption As Object = TypeVal.Value
            ' A Boolean option sets case sensitivity with zero fuzz; any other value goes through
            ' Val, so 0.5 or "0.5" gives a fuzz of 0.5 with case-insensitive matching, and
            ' non-numeric text gives 0.
            If TypeOf myOption Is Boolean Then
                NumericFuzz = 0.0#
                CaseSensitive = CBool(myOption)
            Else
                NumericFuzz = Val(myOption)
                CaseSensitive = False
            End If
        Else
            ' Both options are set on every call, so values from an earlier call never carry over.
            NumericFuzz = 0.0#
            CaseSensitive = False
        End If

        Dim MyClassV As New selectpartablecls
        MyClassV.SelectParTableChampVal(myTable, myChamp, myVal)

        ' Récupérer la sélection et la renvoyer au lisp
        Dim ObjS As New ObjectIdCollection
        ' Same order as above: the search runs first, then its result is read.
        ObjS = GetOdSelectionSet

        ' cherche la fin de la sélection
        Dim iCount As Integer
        iCount = ObjS.Count
        If iCount = 0 Then
            SelParODValLsp = Nothing
        Else
            Dim sset As SelectionSet = Nothing
            If iCount > 0 Then
                sset = AddToSelectionSetId(ObjS)
            End If
            Dim args(0) As TypedValue

            args(0) = New TypedValue(LispDataType.SelectionSet, sset)

            SelParODValLsp = New ResultBuffer(args)
        End If

        RefreshView()

        DisposeObjects()

    End Function


End Class
End Namespace
