' Stand-in for the host's Autodesk.AutoCAD.ApplicationServices API: the one open drawing's editor.
Imports Autodesk.AutoCAD.EditorInput

Namespace Autodesk.AutoCAD.ApplicationServices

    Public NotInheritable Class Application
        ''' <summary>
        ''' Settable only in this stub; the host's is read-only.
        ''' </summary>
        Public Shared Property DocumentManager As DocumentCollection
    End Class

    Public Class DocumentCollection
        Public ReadOnly Property MdiActiveDocument As Document

        Friend Sub New(document As Document)
            MdiActiveDocument = document
        End Sub
    End Class

    Public Class Document
        Public ReadOnly Property Editor As Editor

        Friend Sub New(editor As Editor)
            Me.Editor = editor
        End Sub
    End Class

End Namespace
