''' <summary>
''' Does what a macro does with the library: makes one PSSManagerCom and one PSSManager and reaches
''' UnitConversion, then for each line of standard input, "method,argument,argument,…", calls that
''' method late-bound on the object that has it and prints what it returns.
''' </summary>
Module Program
    Sub Main()
        Dim objects() As Object = {New PSSManager.PSSManagerCom, New PSSManager.PSSManager, New PSSManager.UnitConversion}
        Dim line As String = Console.ReadLine()
        Do While line IsNot Nothing
            Dim parts() As String = line.Split(","c)
            If parts(0).Trim <> "" Then
                Dim target As Object = objects.First(Function(o) o.GetType.GetMethods().Any(Function(m) m.Name.Equals(parts(0), StringComparison.OrdinalIgnoreCase)))
                Dim result As Object = CallByName(target, parts(0), CallType.Method, parts.Skip(1).Cast(Of Object).ToArray())
                If TypeOf result Is Array Then
                    Console.WriteLine(String.Join("|", CType(result, Array).Cast(Of Object)))
                ElseIf result IsNot Nothing Then
                    Console.WriteLine(result)
                End If
            End If
            line = Console.ReadLine()
        Loop
    End Sub
End Module
