' Stand-in for the host's Autodesk.AutoCAD.Colors API: only what the plug-ins call.
Namespace Autodesk.AutoCAD.Colors

    Public Enum ColorMethod
        ByAci = 195
    End Enum

    Public Class Color
        Public ReadOnly Property ColorIndex As Short

        Private Sub New(index As Short)
            ColorIndex = index
        End Sub

        ''' <summary>A colour of the index; ByAci is the only method here.</summary>
        Public Shared Function FromColorIndex(method As ColorMethod, index As Short) As Color
            Return New Color(index)
        End Function
    End Class

End Namespace
