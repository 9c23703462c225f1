' Stand-in for the CAD host, not its code: the start. It opens a drawing file, loads the plug-in
' as NETLOAD does and reads commands and Lisp calls at a Command: prompt.
Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.Gis.Map

Public Module Host
    Private ReadOnly Commands As New Dictionary(Of String, MethodInfo)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly LispFunctions As New Dictionary(Of String, MethodInfo)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly Instances As New Dictionary(Of Type, Object)

    ''' <summary>Arguments: the drawing file, then the plug-in DLL.</summary>
    <STAThread>
    Public Sub Main(ByVal args As String())
        Open(args(0))
        Load(args(1))
        Do
            Console.Write(vbLf & "Command: ")
            Dim line As String = Console.ReadLine()
            If line Is Nothing OrElse line.Trim().Equals("QUIT", StringComparison.OrdinalIgnoreCase) Then Exit Do
            Console.Write(Execute(line))
        Loop
    End Sub

    ''' <summary>
    ''' Reads the drawing file (see README.md) and makes it the active document, named after the file.
    ''' </summary>
    Public Sub Open(ByVal fileName As String)
        Dim db As New Database
        Dim entityId As ObjectId
        For Each line In File.ReadAllLines(fileName)
            Dim parts As String() = line.Split("|"c)
            Select Case parts(0)
                Case "TABLE"
                    Dim table As New ObjectData.Table
                    For Each field In parts.Skip(2)
                        Dim nameAndType As String() = field.Split(":"c)
                        table.FieldDefinitions.Add(New ObjectData.FieldDefinition(nameAndType(0), [Enum].Parse(GetType(Constants.DataType), nameAndType(1))))
                    Next
                    db.ODTables.Add(parts(1), table)
                Case "ENTITY"
                    entityId = db.AddEntity(Convert.ToInt64(parts(1), 16))
                Case "RECORD"
                    Dim table As ObjectData.Table = db.ODTables(parts(1))
                    Dim record As New ObjectData.Record
                    For i As Integer = 0 To table.FieldDefinitions.Count - 1
                        record.Add(New Utilities.MapValue(table.FieldDefinitions(i).Type, parts(i + 2)))
                    Next
                    table.AddRecord(entityId, record)
            End Select
        Next
        Core.Application.DocumentManager.MdiActiveDocument = New Document(Path.GetFileName(fileName), db)
    End Sub

    ''' <summary>
    ''' Loads the plug-in as NETLOAD does: each IExtensionApplication class is created and
    ''' initialized, and the CommandMethod and LispFunction methods are found by their names.
    ''' </summary>
    Public Sub Load(ByVal dllPath As String)
        For Each type In Assembly.LoadFrom(dllPath).GetTypes()
            If GetType(IExtensionApplication).IsAssignableFrom(type) Then
                DirectCast(Activator.CreateInstance(type), IExtensionApplication).Initialize()
            End If
            For Each method In type.GetMethods()
                Dim command = method.GetCustomAttribute(Of CommandMethodAttribute)()
                If command IsNot Nothing Then Commands(command.GlobalName) = method
                Dim lisp = method.GetCustomAttribute(Of LispFunctionAttribute)()
                If lisp IsNot Nothing Then LispFunctions(lisp.GlobalName) = method
            Next
        Next
    End Sub

    ''' <summary>
    ''' Runs a command name, in any case, or a Lisp call such as (SelParTablelsp "TABLE"), and
    ''' returns what the command line shows after it: the Lisp result, an error, or nothing.
    ''' </summary>
    Public Function Execute(ByVal line As String) As String
        Dim words As List(Of Match) = Regex.Matches(line, """([^""]*)""|[^\s()]+").Cast(Of Match)().ToList()
        If words.Count = 0 Then Return Nothing
        Dim isLisp As Boolean = line.TrimStart().StartsWith("(")
        Dim method As MethodInfo = Nothing
        If Not If(isLisp, LispFunctions, Commands).TryGetValue(words(0).Value, method) Then
            Return "Unknown command """ & words(0).Value.ToUpper() & """."
        End If
        If Not Instances.ContainsKey(method.DeclaringType) Then Instances(method.DeclaringType) = Activator.CreateInstance(method.DeclaringType)
        Try
            If Not isLisp Then
                method.Invoke(Instances(method.DeclaringType), Nothing)
                Return Nothing
            End If
            Dim arguments As New ResultBuffer(words.Skip(1).Select(AddressOf LispValue).ToArray())
            Dim result As ResultBuffer = method.Invoke(Instances(method.DeclaringType), {arguments})
            If result Is Nothing Then Return "nil"
            Return "(" & String.Join(" ", result.AsArray().Select(Function(v) v.Value.ToString())) & ")"
        Catch ex As TargetInvocationException
            Return "; error: " & ex.InnerException.Message
        End Try
    End Function

    ''' <summary>Text, T, nil, an integer or a real, as the Lisp reader reads them.</summary>
    Private Function LispValue(ByVal word As Match) As TypedValue
        Dim value As Object = word.Value
        Dim whole As Integer
        Dim real As Double
        If word.Groups(1).Success Then
            value = word.Groups(1).Value
        ElseIf word.Value.Equals("T", StringComparison.OrdinalIgnoreCase) Then
            value = True
        ElseIf word.Value.Equals("nil", StringComparison.OrdinalIgnoreCase) Then
            value = Nothing
        ElseIf Integer.TryParse(word.Value, NumberStyles.Integer, CultureInfo.InvariantCulture, whole) Then
            value = whole
        ElseIf Double.TryParse(word.Value, NumberStyles.Float, CultureInfo.InvariantCulture, real) Then
            value = real
        End If
        ' The plug-in reads only the values, so no Lisp type code is given.
        Return New TypedValue(0, value)
    End Function
End Module
