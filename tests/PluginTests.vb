Imports System.IO
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Each job as the host stand-in runs it: the sample drawing opened, the plug-in loaded, then the
''' command or Lisp call typed at the prompt.
''' </summary>
Public Class PluginTests
    Private ReadOnly Output As New StringWriter

    Public Sub New()
        ' Console output is redirected before Load, so the lines the plug-in's Initialize writes,
        ' and the editor messages, land in Output for the tests to read.
        Console.SetOut(Output)
        Host.Open(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "sample-drawing.txt"))
        ' Each test runs on its own instance, so the sample drawing is reopened and the plug-in
        ' reloaded before every test.
        Host.Load(GetType(Global.DalviTor.DalviTor.MyPlugin).Assembly.Location)
    End Sub

    <Fact>
    Public Sub LoadingPrintsTheFourLinesOfMyPlugin()
        ' Output holds only what loading wrote, since no command has run yet, and empty entries
        ' from the vbCrLf split are dropped.
        Dim lines As String() = Output.ToString().Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
        Assert.Equal(4, lines.Length)
        Assert.StartsWith("Object Data Selection Application Initialized.", lines(0))
        Assert.StartsWith("Use ODSelect command", lines(1))
        Assert.StartsWith("Lisp command SelParTablelsp : (SelParTablelsp 'TABLE' )", lines(2))
        Assert.StartsWith("Lisp command SelParODValLsp : (SelParODValLsp 'TABLE' 'CHAMP' myVal", lines(3))
    End Sub

    <Fact>
    Public Sub SelParTablelspGivesEachObjectWithRecordsOnce()
        ' Handles print in hexadecimal as the drawing file wrote them; Host.Open reads them base
        ' 16 and SelectionSet.ToString writes them with Hex. Each handle appears once because
        ' CreateODSelectionSet stops at the first record that matches.
        Assert.Equal("(<Selection set: 2A 2B 2E>)", Host.Execute("(SelParTablelsp ""PARCELLES"")"))
    End Sub

    <Fact>
    Public Sub SelParODValLspGivesTheObjectsWhoseFieldMatches()
        ' An integer field compared with 2 takes the Int32Value branch of ValeurCorrespond.
        Assert.Equal("(<Selection set: 2B>)", Host.Execute("(SelParODValLsp ""PARCELLES"" ""NUM"" 2)"))
    End Sub

    <Theory>
    <InlineData("(SelParODValLsp ""PARCELLES"" ""NOM"" ""champ*"")", "(<Selection set: 2A>)")>
    <InlineData("(SelParODValLsp ""PARCELLES"" ""NOM"" ""champ*"" T)", "nil")>
    <InlineData("(SelParODValLsp ""PARCELLES"" ""NOM"" ""verger"")", "(<Selection set: 2E>)")>
    <InlineData("(SelParODValLsp ""PARCELLES"" ""SURF"" 1520 0.5)", "(<Selection set: 2A>)")>
    <InlineData("(SelParODValLsp ""PARCELLES"" ""SURF"" 1520)", "nil")>
    <InlineData("(SelParODValLsp ""PARCELLES"" ""AREA"" 1520)", "nil")>
    <InlineData("(SelParODValLsp ""LOTS"" ""NOM"" ""*"")", "nil")>
    <InlineData("(SelParTablelsp ""LOTS"")", "nil")>
    Public Sub LispRules(ByVal lispCall As String, ByVal expected As String)
        ' A call whose selection comes back empty gives "nil".
        Assert.Equal(expected, Host.Execute(lispCall))
    End Sub

    <Fact>
    Public Sub ODSelectGripsTheObjectsOfTheChosenTable()
        ClickSelectionThenFin()

        Dim editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor
        ' The command leaves its result as the implied selection, which SelectImplied gives back.
        Assert.Equal("<Selection set: 2A 2B 2E>", editor.SelectImplied().Value.ToString())
        Assert.Contains("Sélection de 3 entités", Output.ToString())
    End Sub

    <Fact>
    Public Sub ODSelectOpensOnADrawingWithoutTables()
        Dim drawing As String = Path.GetTempFileName()
        ' One entity and no TABLE line, so the drawing has no Object Data tables at all.
        File.WriteAllText(drawing, "ENTITY|2A")
        ' Open replaces the active document that the constructor set, and reads the whole file at
        ' once, so it can be deleted right after.
        Host.Open(drawing)
        File.Delete(drawing)

        ' Execute gives Nothing for a command that ends without an exception, so the dialog must
        ' open and close without error.
        Assert.Null(ClickSelectionThenFin())
    End Sub

    ''' <summary>
    ''' Runs ODSelect as a user does: Sélection, then OK on the message box it may show, then Fin.
    ''' </summary>
    Private Function ClickSelectionThenFin() As String
        Using clicker As New Timer With {.Interval = 500}, closer As New Timer With {.Interval = 500}
            AddHandler closer.Tick,
                Sub()
                    closer.Stop()
                    ' The newest open form is closed, which is the one a click has just shown.
                    Application.OpenForms(Application.OpenForms.Count - 1).Close()
                End Sub
            AddHandler clicker.Tick,
                Sub()
                    clicker.Stop()
                    Dim dialog As Form = Application.OpenForms("FormSelectParTable")
                    ' The closer starts before the click because PerformClick does not return
                    ' while a modal window it opened stays up, and the closer's tick is what
                    ' closes that window.
                    closer.Start()
                    DirectCast(dialog.Controls("BtSelection"), Button).PerformClick()
                    ' If the click opened nothing, the closer is stopped so it cannot later close
                    ' the dialog itself.
                    closer.Stop()
                    DirectCast(dialog.Controls("BtAnnuler"), Button).PerformClick()
                End Sub
            clicker.Start()
            ' Execute blocks inside the dialog's modal loop, and the Forms timers tick in that
            ' loop, which is how the clicks reach the open dialog.
            Return Host.Execute("ODSelect")
        End Using
    End Function
End Class
