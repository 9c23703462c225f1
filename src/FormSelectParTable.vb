Imports Autodesk.AutoCAD.ApplicationServices.Core.Application
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.Gis.Map.ObjectData
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Runtime
Imports System.Data.DataException
Imports System.Collections.Specialized

Public Class FormSelectParTable

    Protected oODTables As Autodesk.Gis.Map.ObjectData.Tables = Nothing
    Protected oODTablePS As Autodesk.Gis.Map.ObjectData.Table = Nothing
    Protected scTableNames As System.Collections.Specialized.StringCollection = Nothing

    ''' <summary>
    ''' Taken once when the form is built, so it stays bound to the document that was active at that
    ''' time.
    ''' </summary>
    Protected Ed As Editor = Globals.GetEditor
    Protected oAcadObjId As ObjectId

    ''' <summary>
    ''' The form closes first, then the filtered entities become the editor's current selection.
    ''' </summary>
    Private Sub BtAnnuler_Click(sender As Object, e As EventArgs) Handles BtAnnuler.Click
        ' annulle l'opération
        Me.Close()
        ' Sélectionne les objets filtrés
        ExportLispSset()
    End Sub

    Private Sub Cbxtable_SelectedIndexChanged(sender As Object, e As EventArgs) Handles Cbxtable.SelectedIndexChanged
    End Sub

    Private Sub BtSelection_Click(sender As Object, e As EventArgs) Handles BtSelection.Click
        Dim indice As Integer = 0
        Dim tablename As String
        'assignation du nom de table
        indice = Cbxtable.SelectedIndex
        ' SelectedIndex is -1 when no table is chosen, as in a drawing without tables.
        If indice < 0 Then
            MsgBox("No table selected")
            Exit Sub
        End If
        ' This relies on the combo items being added in the same order as scTableNames.
        tablename = scTableNames(indice)
        ' obtient l'objet Table
        oODTablePS = oODTables.Item(tablename)
        Ed.WriteMessage(vbCrLf + "Sélection des objets de la table " + tablename + " dans l'espace objet")
        ' matérialise la selection
        CreateODSelectionSet(tablename)
    End Sub

    Private Sub FormSelectParTable_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        InitFormSPT()
    End Sub

    Private Sub InitFormSPT()
        Try
            ' Obtient l'ensemble de la sélection
            GetAutomaticSelectionSet()
            ' obtient la liste des tables
            PopulateODTablesList()
            ToolStripStatusLabelFiltered.Text = "No objects selected with data"
            Me.Text = "Active Document : [" + MapApp.GetDocument(MapApp.ActiveProject).Name + "]"
        Catch ex As System.Data.DataException
            MsgBox(ex.Message)
            Me.Close()
        End Try

    End Sub

    Private Sub PopulateODTablesList()
        Cbxtable.Items.Clear()
        Try
            oODTables = Globals.GetODTables
            scTableNames = oODTables.GetTableNames
            For i As Integer = 0 To scTableNames.Count - 1
                Cbxtable.Items.Add(scTableNames(i))
            Next
            ' Preselects the first table, when the drawing has one.
            If scTableNames.Count > 0 Then Cbxtable.SelectedIndex = 0
        Catch ex As Autodesk.Gis.Map.MapException
            If ex.ErrorCode = 3 Then
                MsgBox("Object not found shit")
            Else
                MsgBox(ex.Message)
            End If
        End Try


    End Sub

    Friend Sub GetAutomaticSelectionSet()
        ' récupère les objets dans l'espace objet et les mets dans un jeu de sélection
        'Créer une transaction
        Dim oTrans As Autodesk.AutoCAD.DatabaseServices.Transaction = Nothing
        'Effacer le jeu de sélection
        GetModelSelectionSet.Clear()

        Try
            ' The candidates are every entity in model space, not the user's current selection.
            oTrans = AcadTrans.StartTransaction()
            'Créer un jeu de sélection
            'http://docs.autodesk.com/ACD/2014/ENU/OSNAPI/files_GUID_8E290C19_4448_4765_A3CA_C76B288235B1_htm.html
            'Note a selection list is simply an array that contains object ids

            Dim iSelectionSet As New ObjectIdCollection
            'Obtenir l'encombrement des blocks
            Dim oBlockTbl As BlockTable = DirectCast(oTrans.GetObject(AcadDB.BlockTableId, OpenMode.ForRead), BlockTable)
            'Créer un bloc record et ouvrir le model space
            Dim oBlDefs As BlockTableRecord = DirectCast(oTrans.GetObject(oBlockTbl.Item(BlockTableRecord.ModelSpace), OpenMode.ForRead), BlockTableRecord)
            ' boucle sur tout le contenu de l'espace objet
            Dim objId As ObjectId
            Dim oAcadEntity As Entity
            For Each objId In oBlDefs
                oAcadEntity = oTrans.GetObject(objId, OpenMode.ForRead)
                iSelectionSet.Add(oAcadEntity.ObjectId)
            Next
            oTrans.Commit()
            ' Set to Nothing after Commit so the Finally block does not abort a transaction that
            ' was already committed.
            oTrans = Nothing
            'Vider et peupler le jeu de sélection
            GetModelSelectionSet = iSelectionSet
            '' Affiche le nombre d'objets caractéristiques de la sélection
            ToolStripStatusLabelSelected.Text = GetModelSelectionSet.Count & " objects in the drawing"
        Catch ex As System.Exception
            MsgBox(ex.Message)
        Finally
            ' Only reached with a live transaction when an exception was raised before Commit.
            If oTrans IsNot Nothing Then
                oTrans.Abort()
                oTrans = Nothing
            End If
        End Try

    End Sub


    'source the 3nd function : CreateACADODPickfirstSelectionItems 
    'ATTENTION ! ne récupère que les objets sur le PS
    'Get ACAD OD below the current PICKFIRST selection set into a selection set of objects with the specified OD table
    Friend Sub CreateODSelectionSet(ByVal sODTableName As String)
        ' Unhighlights the previous result before clearing it, because the old ids are lost once
        ' the set is cleared and those entities would stay highlighted.
        Dim oAcadDoc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim oAcadDB As Autodesk.AutoCAD.DatabaseServices.Database = oAcadDoc.Database
        Dim oAcadEntity As Autodesk.AutoCAD.DatabaseServices.Entity
        Dim iSelectionSet As New ObjectIdCollection 'doit être restitué
        Dim lSelected As Integer
        Dim lPickset As Integer
        Dim oRecs As Autodesk.Gis.Map.ObjectData.Records = Nothing
        'lever la surbrillance de ce qu'il y avait dans le jeu de sélection global
        UnhighlightSelected()
        'Actualiser l'affichage
        RefreshView()

        ' Vider le jeu de sélection
        GetODSelectionSet.Clear()
        'Combien d’objets ont été sélectionnés et regroupés
        lPickset = GetModelSelectionSet.Count

        'Aucun objet sélectionné
        If lPickset = 0 Then
            ' This happens when model space is empty or when GetAutomaticSelectionSet failed.
            MsgBox("No Objects selected")
            Exit Sub
        End If
        ' lPickset<>0
        'IF table non sélectionnée exit
        If Cbxtable.Text = "" Then
            MsgBox("No table selected")
            Exit Sub
        End If


        '' Remplacement du jeu de sélection des entités par la table sélectionnée
        Dim oODTs As Autodesk.Gis.Map.ObjectData.Tables = Nothing
        Dim oODT As Autodesk.Gis.Map.ObjectData.Table = Nothing

        oODTs = Globals.GetODTables
        ' The table is looked up again by name here, so oODTablePS is not used by this method.
        oODT = oODTs(sODTableName)

        ' Nothing is written to the database, so the transaction is disposed without Commit.
        Dim oAcadTrans As Autodesk.AutoCAD.DatabaseServices.Transaction = oAcadDB.TransactionManager.StartTransaction

        Try
            ' boucle sur le jeu de sélection
            ' les records sont obtenus pour chaque objet sélectionné dans la boucle
            ' si des records sont obtenu (>0) alors l'objet est flaggué ou mis dans le jeu de sélection
            For lSelected = 0 To lPickset - 1
                ' A failure on one object shows a message and the loop goes on, so one bad pass
                ' can raise a box per object.
                Try
                    oAcadObjId = GetModelSelectionSet(lSelected)
                    oRecs = oODT.GetObjectTableRecords(0, oAcadObjId, Autodesk.Gis.Map.Constants.OpenMode.OpenForRead, True)
                    ' Only entities with at least one record in the chosen table are kept and
                    ' highlighted.
                    If oRecs.Count > 0 Then
                        oAcadEntity = oAcadTrans.GetObject(oAcadObjId, OpenMode.ForRead)
                        iSelectionSet.Add(oAcadEntity.ObjectId)
                        ' Highlighting only changes the display, so opening for read is enough.
                        oAcadEntity.Highlight()
                    End If
                Catch ex As System.Exception
                    MsgBox(ex.Message)
                End Try
                ' s'assurer que le jeu de record n'est pas vide
                If IsNothing(oRecs) = False Then
                    ' The records are released after each object instead of being held until the
                    ' loop ends.
                    oRecs.Dispose()
                End If
            Next

            ' This replaces the set that UnhighlightSelected and ExportLispSset read.
            GetOdSelectionSet = iSelectionSet
            ' affiche le nombre d'objets dont la sélection matérialise la condition OD de la table choisie
            ToolStripStatusLabelFiltered.Text = GetOdSelectionSet.Count & " objects selected with data"
        Finally
            If oAcadTrans IsNot Nothing Then
                oAcadTrans.Dispose()
            End If
        End Try
        ' être certain que les objects sont supprimés
        oRecs = Nothing
        ' oAcadObjId is a field shared with UnhighlightSelected, so it is reset to the default
        ' ObjectId here.
        oAcadObjId = Nothing
        oODTs = Nothing
        oODT = Nothing
    End Sub

    ''' <summary>
    ''' Clears the highlight on every entity in the current OD set, and a failing entity does not
    ''' stop the others.
    ''' </summary>
    Friend Sub UnhighlightSelected()
        ' LEVER LE  FLAG "SELECTED" SUR TOUS LES OBJETS DANS LE JEU DE SELECTION GLOBAL
        Dim oAcadDB As Autodesk.AutoCAD.DatabaseServices.Database
        Dim oAcadDoc As Autodesk.AutoCAD.ApplicationServices.Document
        Dim oAcadTrans As Autodesk.AutoCAD.DatabaseServices.Transaction
        Dim oAcadEntity As Autodesk.AutoCAD.DatabaseServices.Entity

        Dim iSelectionSet As New ObjectIdCollection 'doit être restitué
        Dim lSelected As Integer

        oAcadDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        oAcadDB = oAcadDoc.Database
        iSelectionSet = GetOdSelectionSet
        ' Get number of items in PICKSET
        Dim lPickset As Integer = iSelectionSet.Count

        oAcadTrans = oAcadDB.TransactionManager.StartTransaction
        Try
            For lSelected = 0 To lPickset - 1
                Try
                    oAcadObjId = iSelectionSet(lSelected)
                    'lever le flag sur tous les éléments de chaque sélection
                    oAcadEntity = oAcadTrans.GetObject(oAcadObjId, OpenMode.ForRead)
                    oAcadEntity.Unhighlight()
                Catch ex As System.Exception
                    MsgBox(ex.Message)
                End Try
            Next
        Finally
            If oAcadTrans IsNot Nothing Then
                oAcadTrans.Dispose()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Redraws the screen so that removed highlights show before the new pass.
    ''' </summary>
    Friend Sub RefreshView()
        ' rafrachir l'affichage
        Dim MapDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument

        Using oCurrentViewportTableRecord As ViewTableRecord = MapDoc.Editor.GetCurrentView
            MapDoc.Editor.UpdateScreen()
        End Using

    End Sub

    ''' <summary>
    ''' Reports the pickfirst count, clears the pickfirst set, then prompts for a new selection and
    ''' reports that count.
    ''' </summary>
    Friend Sub CheckForPickfirstSelection()
        Dim Ed As Editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor

        Dim psr As PromptSelectionResult = Ed.SelectImplied()

        If psr.Status = PromptStatus.OK Then
            Dim SelSet As SelectionSet = psr.Value
            Autodesk.AutoCAD.ApplicationServices.Core.Application.ShowAlertDialog("Number of objects in Pickfirst selection: " & SelSet.Count.ToString())
        Else
            Autodesk.AutoCAD.ApplicationServices.Core.Application.ShowAlertDialog("Number of objects in Pickfirst selection: 0")
        End If

        'Clear the PICKFIRST selection set 
        Dim IdArray As ObjectId() = Nothing
        ' Passing Nothing empties the implied selection, so the prompt below starts with nothing
        ' preselected.
        Ed.SetImpliedSelection(IdArray)

        psr = Ed.GetSelection()

        If psr.Status = PromptStatus.OK Then
            Dim SelSet As SelectionSet = psr.Value
            Autodesk.AutoCAD.ApplicationServices.Core.Application.ShowAlertDialog("Number of objects selected: " & SelSet.Count.ToString())
        Else
            Autodesk.AutoCAD.ApplicationServices.Core.Application.ShowAlertDialog("Number of objects selected: 0")
        End If
    End Sub

    ''' <summary>
    ''' With an empty OD set it returns at once and the editor's selection is left as it was.
    ''' </summary>
    Friend Sub ExportLispSset()
        Dim oEd As Editor = GetEditor()
        Dim iSelectionSet As New ObjectIdCollection 'doit être restitué
        Dim oSels As SelectionSet = Nothing
        'Récupérer la sélection via objectid
        iSelectionSet = GetOdSelectionSet
        Dim lPickSet As Integer = iSelectionSet.Count
        If lPickSet = 0 Then
            Exit Sub
            'sortir, sans rien faire
        End If

        If iSelectionSet.Count > 0 Then
            oSels = AddToSelectionSetId(iSelectionSet)
            ' Making the set the implied selection leaves the entities gripped, so the next
            ' command acts on them.
            oEd.SetImpliedSelection(oSels)
        End If

        Dim tvs() As TypedValue = {New TypedValue(LispDataType.SelectionSet, oSels)}
        Dim oRb As New Autodesk.AutoCAD.DatabaseServices.ResultBuffer(tvs)

        oEd.WriteMessage(vbLf + "Sélection de " + oSels.Count.ToString + " entités")

    End Sub
   
End Class
