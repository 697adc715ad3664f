Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Acad

''' <summary>Runs a plug-in in the stand-in's command line as a person does, and answers its windows.</summary>
Public Module Host

    ''' <summary>Loads the plug-in, types these lines and gives back the lines that the command line printed.</summary>
    Public Function Run(plugin As String, ParamArray lines As String()) As String()
        Dim output As New StringWriter()
        CommandLine.Run(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, plugin), New StringReader(String.Join(vbLf, lines) & vbLf), output)
        Return output.ToString().Replace(vbCr, "").Split(ControlChars.Lf)
    End Function

    ''' <summary>As Run, while each window that opens is handed to answer, which closes it.</summary>
    Public Function RunAnswering(answer As Action(Of Form), plugin As String, ParamArray lines As String()) As String()
        Using timer As New Timer() With {.Interval = 200}
            AddHandler timer.Tick, Sub()
                                       For Each form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible).ToList()
                                           answer(form)
                                       Next
                                   End Sub
            timer.Start()
            Return Run(plugin, lines)
        End Using
    End Function

    ''' <summary>What a message box says; it is then closed.</summary>
    Public Function CloseMessageBox(form As Form) As String
        Dim text = CStr(form.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form))
        form.Close()
        Return text
    End Function

    ''' <summary>Sets the GardenPath dialog's fields and clicks one of its buttons.</summary>
    Public Function FillGardenPath(radius As String, checks As String(), button As String) As Action(Of Form)
        Return Sub(form)
                   Dim find = Function(name As String) form.Controls.Find(name, True).Single()
                   If radius IsNot Nothing Then find("tb_RadiusOfTile").Text = radius
                   For Each name In checks
                       CType(find(name), RadioButton).Checked = True
                   Next
                   CType(find(button), Button).PerformClick()
               End Sub
    End Function

End Module
