' Stand-in for the CAD host, not its code: the application, its documents and transactions.
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput

Namespace Autodesk.AutoCAD.ApplicationServices

    Public NotInheritable Class Application
        Public Shared Function ShowModalDialog(ByVal formToShow As Form) As DialogResult
            ' The dialog is shown with no owner window, unlike AutoCAD, which makes the host's
            ' main window its parent.
            Return formToShow.ShowDialog()
        End Function
    End Class

    Public Class DocumentCollection
        Public Property MdiActiveDocument As Document
    End Class

    Public Class Document
        Public ReadOnly Property Name As String
        Public ReadOnly Property Database As Database
        Public ReadOnly Property Editor As New Editor

        Friend Sub New(ByVal name As String, ByVal database As Database)
            Me.Name = name
            Me.Database = database
        End Sub
    End Class

    Public Class TransactionManager
        Private ReadOnly m_database As Database

        Friend Sub New(ByVal database As Database)
            m_database = database
        End Sub

        Public Function StartTransaction() As Transaction
            Return New Transaction(m_database)
        End Function
    End Class

End Namespace

Namespace Autodesk.AutoCAD.ApplicationServices.Core

    Public NotInheritable Class Application
        Public Shared ReadOnly Property DocumentManager As New DocumentCollection

        Public Shared Sub ShowAlertDialog(ByVal message As String)
            MessageBox.Show(message)
        End Sub
    End Class

End Namespace
