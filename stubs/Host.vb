' Plain stand-in for BricsCAD's host, not BricsCAD: loads a plug-in as NETLOAD would, then runs
' typed lines: a command name, "(name)" for a LISP function, or "SETVAR NAME VALUE".
Module Host
    Sub Main(args As String())
        Dim types = Reflection.Assembly.LoadFrom(args(0)).GetTypes()
        For Each t In types.Where(Function(x) GetType(IExtensionApplication).IsAssignableFrom(x) AndAlso x.IsClass)
            CType(Activator.CreateInstance(t), IExtensionApplication).Initialize()
        Next
        Dim methods = types.SelectMany(Function(t) t.GetMethods())
        Dim line = Console.ReadLine()?.Trim()
        While line IsNot Nothing
            Dim words = line.Split(" "c)
            If words.Length = 3 AndAlso words(0).ToUpper() = "SETVAR" Then Application.SetSystemVariable(words(1), words(2))
            For Each m In methods
                For Each a In m.GetCustomAttributes(False)
                    If TypeOf a Is CommandMethodAttribute AndAlso String.Equals(a.GlobalName, line, StringComparison.OrdinalIgnoreCase) Then m.Invoke(Nothing, Nothing)
                    If TypeOf a Is LispFunctionAttribute AndAlso String.Equals("(" & a.GlobalName & ")", line, StringComparison.OrdinalIgnoreCase) Then Console.WriteLine(m.Invoke(Nothing, {Nothing}))
                Next
            Next
            line = Console.ReadLine()?.Trim()
        End While
    End Sub
End Module
