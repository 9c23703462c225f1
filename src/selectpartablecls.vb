Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.Gis.Map.ObjectData

''' <summary>
''' Searches model space for the objects that hold Object Data records of a table, or whose field in
''' that table matches a value, and leaves them in GetOdSelectionSet for the Lisp functions.
''' </summary>
Public Class selectpartablecls

    ' Sélectionne les objets qui portent au moins un record de la table
    Public Sub SelectParTable(ByVal sODTableName As String)
        CreateODSelectionSet(sODTableName, Nothing, Nothing)
    End Sub

    ' Sélectionne les objets dont le champ de la table correspond à la valeur
    Public Sub SelectParTableChampVal(ByVal sODTableName As String, ByVal sChamp As String, ByVal oVal As Object)
        CreateODSelectionSet(sODTableName, sChamp, oVal)
    End Sub

    ''' <summary>
    ''' Without a field name any record of the table is enough. An unknown table or field leaves
    ''' the set empty.
    ''' </summary>
    Private Sub CreateODSelectionSet(ByVal sODTableName As String, ByVal sChamp As String, ByVal oVal As Object)
        Dim iSelectionSet As New ObjectIdCollection
        Dim oTrans As Transaction = AcadTrans.StartTransaction()
        Try
            Dim oODT As Table = GetODTables(sODTableName)
            ' indice du champ dans la table
            Dim iChamp As Integer = -1
            For i As Integer = 0 To oODT.FieldDefinitions.Count - 1
                If oODT.FieldDefinitions(i).Name = sChamp Then iChamp = i
            Next
            If sChamp IsNot Nothing AndAlso iChamp < 0 Then Exit Try

            ' boucle sur tout le contenu de l'espace objet
            Dim oBlockTbl As BlockTable = oTrans.GetObject(AcadDB.BlockTableId, OpenMode.ForRead)
            Dim oBlDefs As BlockTableRecord = oTrans.GetObject(oBlockTbl.Item(BlockTableRecord.ModelSpace), OpenMode.ForRead)
            For Each objId As ObjectId In oBlDefs
                Using oRecs As Records = oODT.GetObjectTableRecords(0, objId, Autodesk.Gis.Map.Constants.OpenMode.OpenForRead, True)
                    ' un seul record qui correspond suffit
                    For Each oRec As Record In oRecs
                        If sChamp Is Nothing OrElse ValeurCorrespond(oRec(iChamp), oVal) Then
                            iSelectionSet.Add(objId)
                            Exit For
                        End If
                    Next
                End Using
            Next
        Catch ex As Autodesk.Gis.Map.MapException
            ' table inconnue : le jeu de sélection reste vide
        Finally
            oTrans.Dispose()
        End Try
        GetOdSelectionSet = iSelectionSet
    End Sub

    ' Texte : netwcmatch selon CaseSensitive ; nombre : écart d'au plus NumericFuzz
    Private Function ValeurCorrespond(ByVal oMapVal As Autodesk.Gis.Map.Utilities.MapValue, ByVal oVal As Object) As Boolean
        Select Case oMapVal.Type
            Case Autodesk.Gis.Map.Constants.DataType.Character
                Return netwcmatch(oMapVal.StrValue, CStr(oVal), CaseSensitive)
            Case Autodesk.Gis.Map.Constants.DataType.Integer
                Return Math.Abs(oMapVal.Int32Value - oVal) <= NumericFuzz
            Case Else
                Return Math.Abs(oMapVal.DoubleValue - oVal) <= NumericFuzz
        End Select
    End Function

End Class
