' Stand-in for AutoCAD's start: loads the plug-in DLL named as the first argument, then runs each
' command typed on standard input, one a line, on the WinForms UI thread, until input ends.
Imports System.Reflection
Imports System.Threading
Imports Autodesk.AutoCAD.Runtime

Module Host
    Private ReadOnly commands As New Dictionary(Of String, MethodInfo)(StringComparer.OrdinalIgnoreCase)
    ' One instance of each command class, kept for the drawing.
    Private ReadOnly instances As New Dictionary(Of Type, Object)

    Sub Main(args As String())
        For Each type In Assembly.LoadFrom(args(0)).GetTypes()
            For Each method In type.GetMethods()
                Dim command = method.GetCustomAttribute(Of CommandMethodAttribute)()
                If command IsNot Nothing Then commands(command.GlobalName) = method
            Next
        Next
        Dim ui As New Control
        ui.CreateControl()
        Dim reader As New Thread(
            Sub()
                Console.Write("Command: ")
                Dim line = Console.ReadLine()
                Do While line IsNot Nothing
                    ui.Invoke(New MethodInvoker(Sub() Run(line.Trim())))
                    Console.Write("Command: ")
                    line = Console.ReadLine()
                Loop
                ui.Invoke(New MethodInvoker(AddressOf Application.ExitThread))
            End Sub) With {.IsBackground = True}
        reader.Start()
        Application.Run()
    End Sub

    Private Sub Run(name As String)
        If name = "" Then Return
        Dim method As MethodInfo = Nothing
        If Not commands.TryGetValue(name, method) Then
            Console.WriteLine($"Unknown command ""{name}"".")
            Return
        End If
        Dim instance As Object = Nothing
        If Not method.IsStatic AndAlso Not instances.TryGetValue(method.DeclaringType, instance) Then
            instance = Activator.CreateInstance(method.DeclaringType)
            instances(method.DeclaringType) = instance
        End If
        method.Invoke(instance, Nothing)
    End Sub
End Module
