' STAND-IN: this is not Visual Basic's MsgBox, which needs Windows Forms and can't show a box here.
' It sits in the global namespace, so PSSManager's calls bind to it ahead of the imported
' Microsoft.VisualBasic.Interaction.MsgBox. It writes the prompt to standard error and answers Ok.
Public Module ConsoleMsgBox
    Public Function MsgBox(ByVal Prompt As Object) As MsgBoxResult
        Console.Error.WriteLine(Prompt)
        Return MsgBoxResult.Ok
    End Function
End Module
